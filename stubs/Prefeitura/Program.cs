// STAND-IN, not the real services: one small server in place of the city halls' NFS-e web services
// that ServiceNFSe's integration classes call. It keeps lots, RPS and NFS-e in a JSON file
// (DATA_DIR/prefeitura.json) and answers from what it keeps; nothing is canned.
//  * ABRASF SOAP 1.1/1.2 (PadraoAbrasf 1.00/2.0x and the classes/proxies built on it): any POST of a
//    SOAP envelope whose body carries an ABRASF document (nested, CDATA or escaped text in
//    nfseDadosMsg/xmlEnvio/xml/arg...). The operation comes from the document's root
//    (EnviarLoteRpsEnvio, EnviarLoteRpsSincronoEnvio, GerarNfseEnvio, ConsultarSituacaoLoteRpsEnvio,
//    ConsultarLoteRpsEnvio, ConsultarNfseRpsEnvio, ConsultarNfse[Faixa|ServicoPrestado]Envio,
//    CancelarNfseEnvio, SubstituirNfseEnvio); the reply is <{Op}Response><outputXML|return|{Op}Result>
//    with the ABRASF reply as nested XML (hand-built clients: CDATA/nested request or a RestSharp
//    client) or as escaped text (generated proxies). Errors: ListaMensagemRetorno/MensagemRetorno.
//  * National standard (PadraoNFSeNacional, REST/JSON): POST .../nfse {dpsXmlGZipB64},
//    GET .../nfse/{chave}, POST .../nfse/{chave}/eventos {pedidoRegistroEventoXmlGZipB64},
//    GET /cnpj/{cnpj} (publica.cnpj.ws MEI lookup), GET .../parametros_municipais/{ibge}/convenio.
//  * CONAM ws_nfe (PROCESSARPS, CONSULTAPROTOCOLO, CONSULTANOTASPROTOCOLO, CANCELANOTAELETRONICA),
//    EL ISSONLINE RpsServiceService (session, lot, queries, cancel, and the user's last lot/RPS, company,
//    taxpayer, CNAE and services, from the lots that user sent), IPM multipart form post.
//  * ABASE NFSeWS's own operations (Abase.cs), DSF LoteRpsService (Dsf.cs: lot, queries, cancellation),
//    SIL Tecnologia's ConsultarAtividades (Sil.cs).
//  * Aspec JSON emission (Aspec.cs), ISSMap/Gemmap encrypted XML emission and query by RPS (Gemmap.cs), Barueri's
//    RPS-file web service (BarueriWs.cs), Lençóis Paulista's GerarNotaFiscal and CancelarNotaFiscal (LencoisPaulista.cs).
//  * Sigcorp (Sigcorp.cs), Belsavik Informatica (Belsavik.cs), Bauhaus REST/JSON (Bauhaus.cs).
//  * Families whose SOAP carries their own document: ISS Online / Assessor Público's NFSE (AssessorPublico.cs),
//    Infisc (Infisc.cs), ISS Eletrônico (IssEletronico.cs), Governa (Governa.cs).
//  * Gefisco's NFSePrefeituraCamboriu (Gefisco.cs), D2TI's XML post (D2ti.cs).
//  * SIAPPA's GeneXus services (Siappa.cs), lots answered at once (Tinus.cs: Tinus, lots sent to ...Sincrono),
//    Saturno's Nota (Saturno.cs), RLZ's Votuporanga layout (RlzInformatica.cs), the SIAP validation page
//    (SiapNetWs.cs), Abaco's one URL per operation (Abaco.cs).
//  * GIAP's REST XML (Giap.cs), WebFisco's PHP SOAP (WebFisco.cs); ABRASF clients' wrappers, renamed
//    documents and Goiânia's layout, and ConsultarNfseServicoTomado (AbrasfVariantes.cs).
// XML signatures are accepted as sent; certificates are not checked.
// Usage: PrefeituraStub [--port 8085] [--data DIR] [--https-port 443 --https-ip 127.0.0.2 --cert C.crt --key C.key]
using System.Globalization;
using System.IO.Compression;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Xml.Linq;

string Arg(string name, string padrao)
{
    var i = Array.IndexOf(args, name);
    return i >= 0 && i + 1 < args.Length ? args[i + 1] : padrao;
}

var port = int.Parse(Arg("--port", "8085"));
var dir = Arg("--data", "/tmp/prefeitura-stand-in");
var httpsPort = int.Parse(Arg("--https-port", "0"));
Directory.CreateDirectory(dir);
var servicos = new Servicos(Path.Combine(dir, "prefeitura.json"));

var builder = WebApplication.CreateSlimBuilder();
builder.Logging.ClearProviders();
builder.WebHost.ConfigureKestrel(k =>
{
    k.Listen(IPAddress.Loopback, port);
    if (httpsPort > 0)
    {
        var cert = X509Certificate2.CreateFromPemFile(Arg("--cert", ""), Arg("--key", ""));
        k.Listen(IPAddress.Parse(Arg("--https-ip", "127.0.0.2")), httpsPort, o => o.UseHttps(cert));
    }
});
var app = builder.Build();
app.Run(servicos.Atender);
Console.WriteLine($"Prefeitura stand-in on http://127.0.0.1:{port}" + (httpsPort > 0 ? $" and https://{Arg("--https-ip", "127.0.0.2")}:{httpsPort}" : ""));
app.Run();

record Resposta(int Status, string Tipo, string Corpo);

class Msg
{
    public string Codigo { get; set; }
    public string Mensagem { get; set; }
    public string Correcao { get; set; }
}

class Lote
{
    public string Familia { get; set; }
    public string Protocolo { get; set; }
    public string NumeroLote { get; set; }
    public string Cnpj { get; set; }
    public DateTime Recebimento { get; set; }
    public int Situacao { get; set; } // ABRASF: 3 processado com erro, 4 processado com sucesso
    public List<Msg> Erros { get; set; } = new();
    public List<long> Notas { get; set; } = new();
    public string Usuario { get; set; } // EL ISSONLINE: the user whose session sent it
}

class Nota
{
    public string Familia { get; set; }
    public long Numero { get; set; }
    public string Codigo { get; set; } // código de verificação (national: chave de acesso)
    public DateTime Emissao { get; set; }
    public string Cnpj { get; set; }
    public string Im { get; set; }
    public string RpsNumero { get; set; }
    public string RpsSerie { get; set; }
    public string RpsTipo { get; set; }
    public string Protocolo { get; set; }
    public string Ns { get; set; }
    public string Versao { get; set; }
    public string Xml { get; set; } // ABRASF: the declaration/InfRps as sent; national: the NFS-e
    public decimal Valor { get; set; }
    public decimal Iss { get; set; }
    public string Aliquota { get; set; }
    public string Tomador { get; set; }
    public string Municipio { get; set; }
    public DateTime? Cancelamento { get; set; }
    public string CodigoCancelamento { get; set; }
    public long? SubstituidaPor { get; set; }
}

class Db
{
    public long UltimaNota { get; set; }
    public long UltimoProtocolo { get; set; }
    public List<Lote> Lotes { get; set; } = new();
    public List<Nota> Notas { get; set; } = new();
    public List<string> Sessoes { get; set; } = new();
}

partial class Servicos
{
    const string Soap11 = "http://schemas.xmlsoap.org/soap/envelope/";
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    readonly string arquivo;
    readonly object trava = new();
    readonly Db db;

    public Servicos(string arquivo)
    {
        this.arquivo = arquivo;
        db = File.Exists(arquivo) ? JsonSerializer.Deserialize<Db>(File.ReadAllText(arquivo)) : new Db();
    }

    void Gravar()
    {
        File.WriteAllText(arquivo + ".tmp", JsonSerializer.Serialize(db));
        File.Move(arquivo + ".tmp", arquivo, true);
    }

    public async Task Atender(HttpContext ctx)
    {
        var req = ctx.Request;
        Resposta r;
        try
        {
            // AtendeNet names its multipart body "text-xml" (with the boundary): it is read as the form it is.
            if (!req.HasFormContentType && req.ContentType?.Contains("boundary=") == true)
                req.ContentType = "multipart/form-data" + req.ContentType[req.ContentType.IndexOf(';')..];
            if (req.Path.Value?.EndsWith("/validar.nfse.php") == true)
            {
                var validar = await req.ReadFormAsync();
                lock (trava) r = SiapNetValidar(validar); // SiapNetWs.cs
            }
            else if (req.HasFormContentType)
            {
                var form = await req.ReadFormAsync();
                // IpmSistemas posts the file as "arquivo" with its login in Basic authorization, and no city field.
                var f1 = form.Files.GetFile("f1") ?? form.Files.GetFile("arquivo");
                string xml = null;
                if (f1 != null)
                    using (var s = new StreamReader(f1.OpenReadStream(), Encoding.Latin1)) xml = await s.ReadToEndAsync();
                var basica = Regex.Match(req.Headers.Authorization.ToString(), "^Basic (.+)$");
                var par = basica.Success ? Encoding.Latin1.GetString(Convert.FromBase64String(basica.Groups[1].Value)).Split(':', 2) : new string[] { form["login"], form["senha"] };
                lock (trava) r = Ipm(par[0], par.ElementAtOrDefault(1), basica.Success ? null : form["cidade"].ToString(), xml);
            }
            else
            {
                using var ms = new MemoryStream();
                await req.Body.CopyToAsync(ms);
                var charset = req.ContentType != null ? Regex.Match(req.ContentType, "charset=\"?([\\w-]+)", RegexOptions.IgnoreCase).Groups[1].Value : "";
                var enc = charset.StartsWith("iso-8859", StringComparison.OrdinalIgnoreCase) ? Encoding.Latin1 : Encoding.UTF8;
                var corpo = enc.GetString(ms.ToArray()).Trim('\uFEFF', ' ', '\r', '\n', '\t');
                var ua = req.Headers.UserAgent.ToString();
                certificadoCliente = ctx.Connection.ClientCertificate; // Abase.cs
                urlPedido = $"{req.Scheme}://{req.Host}{req.PathBase}{req.Path}"; // Tinus.cs, Saturno.cs, Siappa.cs, Abaco.cs
                var basico = req.Headers.Authorization.ToString();
                lock (trava)
                    r = basico.StartsWith("Basic ") && corpo.Contains("\"cnpjPrestador\"") ? Softplan(req.Path.Value ?? "/", basico, corpo) // Softplan.cs
                        : basico.StartsWith("Basic ") && !corpo.StartsWith('<') ? Bauhaus(req.Method, req.Path.Value ?? "/", req.Query, basico, corpo)
                        : corpo.StartsWith('[') ? Aspec(corpo) : EGemmap(req.Method, req.Path.Value ?? "/", corpo) ? Gemmap(req.Path.Value ?? "/", corpo)
                        : EhGiap(corpo) ? Giap(basico, corpo) // Giap.cs
                        : req.Method == "GET" || !corpo.StartsWith('<') ? Nacional(req.Method, req.Path.Value ?? "/", corpo)
                        : Soap(corpo, ua.Contains("RestSharp", StringComparison.OrdinalIgnoreCase));
            }
        }
        catch (Exception ex)
        {
            r = new Resposta(500, "text/xml; charset=utf-8", Fault(Soap11, "soap:Server", ex.Message));
        }
        Console.WriteLine($"{DateTime.Now:HH:mm:ss} {req.Method} {req.Path} -> {r.Status}");
        ctx.Response.StatusCode = r.Status;
        ctx.Response.ContentType = r.Tipo;
        await ctx.Response.WriteAsync(r.Corpo, Encoding.UTF8);
    }

    static string Fault(string sns, string codigo, string texto)
    {
        XNamespace s = sns;
        var fault = sns == Soap11
            ? new XElement(s + "Fault", new XElement("faultcode", codigo), new XElement("faultstring", texto))
            : new XElement(s + "Fault", new XElement(s + "Code", new XElement(s + "Value", "soap:Receiver")), new XElement(s + "Reason", new XElement(s + "Text", texto)));
        return new XElement(s + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", sns), new XElement(s + "Body", fault)).ToString(SaveOptions.DisableFormatting);
    }

    // ------------------------------------------------------------------ SOAP
    Resposta Soap(string corpo, bool restSharp)
    {
        var raiz = XDocument.Parse(corpo).Root;
        var soap = raiz.Name.LocalName == "Envelope";
        var sns = soap ? raiz.Name.NamespaceName : Soap11;
        var tipo = sns == Soap11 ? "text/xml; charset=utf-8" : "application/soap+xml; charset=utf-8";
        var op = soap ? raiz.Elements().First(e => e.Name.LocalName == "Body").Elements().First() : raiz;
        var nsOp = op.Name.Namespace;
        var nomeOp = Regex.Replace(op.Name.LocalName, "Request$", "");
        XElement resultado;
        bool escapar = false;
        string nomeRetorno;

        if (nsOp == "http://rpsservice.elissonline/")
        {
            resultado = IssOnline(nomeOp, op.Elements().Select(e => e.Value).ToArray());
            nomeRetorno = null; // IssOnline already names its "return" element (or none)
        }
        else if (nsOp == SiappaWs || nsOp == RlzIssqnWs || nsOp == AbacoWs) // Siappa.cs, RlzInformatica.cs, Abaco.cs: the result element
            (resultado, nomeRetorno) = (nsOp == SiappaWs ? Siappa(nomeOp, op) : nsOp == RlzIssqnWs ? RlzIssqn(nomeOp, op) : Abaco(nomeOp, op), null);
        else if (nsOp == AbaseWs && nomeOp is "BuscaDadosContribuinte" or "retornaProtocoloco" or "TestSignature")
            (resultado, nomeRetorno) = (Abase(nomeOp, op.Elements().Select(e => e.Value).ToArray()), null); // Abase.cs: the result element
        else if (nsOp == DsfWs)
            (resultado, nomeRetorno) = (Dsf(nomeOp, AcharDados(op).Item1), null); // Dsf.cs: the return element
        else if (nsOp == SaoPauloWs || nsOp == EquiplanoWs) // SaoPaulo.cs, Equiplano.cs: each its reply element
            (resultado, nomeRetorno) = (nsOp == SaoPauloWs ? SaoPaulo(nomeOp, AcharDados(op).Item1) : Equiplano(nomeOp, AcharDados(op).Item1), null);
        else if (EhWebFisco(nsOp))
            (resultado, nomeRetorno) = (WebFisco(nomeOp, op), null); // WebFisco.cs: the return element
        else if (DocumentoRenomeado(op) is { } renomeado) // AbrasfVariantes.cs: the reply's content straight in the response
            (resultado, nomeRetorno) = (new XElement("Lista", Abrasf(renomeado).Elements()), null);
        else if (nsOp == "http://www.barueri.sp.gov.br/nfe" || nsOp == "http://apl2.lencoispaulista.sp.gov.br/")
        {
            resultado = nsOp == "http://www.barueri.sp.gov.br/nfe" ? BarueriWs(nomeOp, op) : LencoisPaulista(nomeOp, op);
            nomeRetorno = null; // each names its own {Op}Result
        }
        else if (nsOp == Tempuri && nomeOp is "LeRPSeGravaNota" or "ConsultaNotaporRPS" or "CancelarNota" || nsOp == "http://www.ctaconsult.com/nfse")
            (resultado, nomeRetorno) = (nsOp == Tempuri ? Gefisco(nomeOp, op) : D2ti(op), null); // Gefisco.cs: {Op}Result; D2ti.cs: a bare document
        else if (nsOp == "urn:sigiss_ws" || op.Elements().Any(e => e.Name.LocalName == "json"))
        {
            resultado = nsOp == "urn:sigiss_ws" ? Sigcorp(nomeOp, op) : Belsavik(nomeOp, op);
            nomeRetorno = null; // both name their own result elements
        }
        else
        {
            var (dados, modo) = AcharDados(op);
            if (dados == null)
                return new Resposta(500, tipo, Fault(sns, "soap:Client", "Nenhum XML de dados encontrado na mensagem."));
            if (dados.Name.LocalName.StartsWith("sdt_", StringComparison.OrdinalIgnoreCase))
            {
                resultado = Conam(nomeOp.Contains('.') ? nomeOp[(nomeOp.IndexOf('.') + 1)..] : nomeOp, dados);
                nomeRetorno = null;
            }
            else if (dados.Name.LocalName.EndsWith("Envio"))
            {
                resultado = LoteAtendidoNaHora(nomeOp, dados); // Tinus.cs
                resultado = Saturno(dados, resultado); // Saturno.cs
                if (op.Elements().Any(e => e.Name.LocalName == "mensagemXML")) Vitoria(resultado); // Vitoria.cs
                escapar = modo == "texto" && !restSharp;
                nomeRetorno = op.Descendants().Any(e => e.Name.LocalName == "nfseDadosMsg") ? "outputXML"
                    : nsOp.NamespaceName.StartsWith("http://tempuri.org") || nsOp.NamespaceName.StartsWith("http://www.e-governeapps2") || nsOp.NamespaceName == "http://www.nfe.com.br/" || RespondeResult(nsOp) ? op.Name.LocalName + "Result"
                    : "return";
                if (nsOp == AbaseWs) // Abase.cs: its proxies read XmlNode results, but ConsultaNfseRps's string
                    (nomeRetorno, escapar) = (op.Name.LocalName + "Result", nomeOp == "ConsultaNfseRps");
            }
            else if ((dados.Name.LocalName switch // each family's own document: AssessorPublico.cs, Infisc.cs, IssEletronico.cs, Governa.cs
                     {
                         "NFSE" => AssessorPublico(op, dados),
                         "envioLote" or "pedidoStatusLote" or "pedidoLoteNFSe" or "pedCancelaNFSe" => Infisc(op, dados),
                         "NFEEletronica" or "ISSECancelaNFe" => IssEletronico(nomeOp, op, dados),
                         "tcLoteNota" or "tcConsultaRPS" or "tcCancelamentoNota" => Governa(nomeOp, op, dados),
                         _ => null,
                     }) is XElement proprio)
                (resultado, nomeRetorno) = (proprio, null);
            else
                return new Resposta(500, tipo, Fault(sns, "soap:Client", $"Documento {dados.Name.LocalName} não reconhecido."));
        }
        if (!soap)
            return new Resposta(200, "text/xml; charset=utf-8", resultado.ToString(SaveOptions.DisableFormatting));

        XNamespace s = sns;
        object conteudo = nomeRetorno == null ? (resultado?.Name == "Lista" ? resultado.Elements() : resultado)
            : new XElement(nomeRetorno.EndsWith("Result") ? nsOp + nomeRetorno : nomeRetorno, escapar ? resultado.ToString(SaveOptions.DisableFormatting) : resultado);
        var resposta = new XElement(nsOp + (nomeOp + "Response"), conteudo);
        if (nsOp != XNamespace.None)
            resposta.Add(new XAttribute(XNamespace.Xmlns + "ns2", nsOp.NamespaceName));
        var env = new XElement(s + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", sns), new XElement(s + "Body", resposta));
        return new Resposta(200, tipo, env.ToString(SaveOptions.DisableFormatting));
    }

    // Finds the data document under the operation element: a nested element, or the text
    // (CDATA or escaped) of an element that holds XML; an ABRASF "cabecalho" is skipped.
    static (XElement, string) AcharDados(XElement op)
    {
        foreach (var e in op.DescendantsAndSelf())
        {
            var nome = e.Name.LocalName;
            if (e.HasElements && (nome.EndsWith("Envio") && !Envoltorio(e) || nome.StartsWith("sdt_", StringComparison.OrdinalIgnoreCase))) // AbrasfVariantes.cs
                return (e, "aninhado");
            if (!e.HasElements && e.Value.TrimStart().StartsWith('<'))
            {
                XElement doc;
                try { doc = XDocument.Parse(e.Value.Trim()).Root; } catch { continue; }
                if (doc.Name.LocalName == "cabecalho") continue;
                return (doc, e.Nodes().OfType<XCData>().Any() ? "cdata" : "texto");
            }
        }
        return (null, null);
    }

    // ------------------------------------------------------------------ helpers
    static XElement D(XElement e, params string[] nomes)
    {
        foreach (var n in nomes)
        {
            e = e?.Descendants().FirstOrDefault(x => x.Name.LocalName == n);
            if (e == null) return null;
        }
        return e;
    }

    static string V(XElement e, params string[] nomes) => D(e, nomes)?.Value.Trim() ?? "";

    static string Filho(XElement e, string nome) => e?.Elements().FirstOrDefault(x => x.Name.LocalName == nome)?.Value.Trim() ?? "";

    static decimal Dec(string s)
    {
        if (string.IsNullOrWhiteSpace(s)) return 0;
        if (s.Contains(',')) s = s.Replace(".", "").Replace(',', '.');
        return decimal.TryParse(s, NumberStyles.Any, Inv, out var d) ? d : -1;
    }

    static string F2(decimal d) => d.ToString("0.00", Inv);

    static string Digitos(string s) => new string((s ?? "").Where(char.IsDigit).ToArray());

    static string CodigoVerificacao() => RandomNumberGenerator.GetString("ABCDEFGHJKLMNPQRSTUVWXYZ23456789", 9);

    static bool CnpjValido(string c)
    {
        c = Digitos(c);
        if (c.Length != 14 || c.Distinct().Count() == 1) return false;
        int Dv(int n)
        {
            int[] pesos = n == 12 ? new[] { 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 } : new[] { 6, 5, 4, 3, 2, 9, 8, 7, 6, 5, 4, 3, 2 };
            var soma = pesos.Select((p, i) => p * (c[i] - '0')).Sum() % 11;
            return soma < 2 ? 0 : 11 - soma;
        }
        return Dv(12) == c[12] - '0' && Dv(13) == c[13] - '0';
    }

    // The second of issue and a counter: unique across lots, and across a restart on a fresh data file.
    string NovoProtocolo() => DateTime.Now.ToString("yyyyMMddHHmmss") + (++db.UltimoProtocolo % 100).ToString("D2");

    static XElement SemAssinatura(XElement e)
    {
        var c = new XElement(e);
        c.Descendants().Where(x => x.Name.LocalName == "Signature").ToList().ForEach(x => x.Remove());
        return c;
    }

    // ------------------------------------------------------------------ ABRASF
    // Error codes in the family's style (E + number); E79 is the one the program's parser acts on.
    static readonly Dictionary<string, (string, string)> Erros = new()
    {
        ["E4"] = ("Esse RPS não foi enviado para a nossa base de dados.", "Verifique o número, a série e o tipo do RPS."),
        ["E10"] = ("RPS já informado.", "Para essa Inscrição Municipal/CNPJ já existe um RPS informado com o mesmo número, série e tipo."),
        ["E11"] = ("Número do RPS não informado.", "Informe o número do RPS."),
        ["E18"] = ("Valor dos serviços inválido.", "Informe um valor dos serviços maior que zero."),
        ["E23"] = ("Item da Lista de Serviço não informado.", "Informe o item da lista de serviço."),
        ["E41"] = ("Discriminação do serviço não informada.", "Informe a discriminação do serviço."),
        ["E46"] = ("CNPJ do prestador não informado.", "Informe o CNPJ do prestador."),
        ["E47"] = ("CNPJ do prestador inválido.", "Informe um CNPJ válido."),
        ["E50"] = ("Inscrição Municipal do prestador não informada.", "Informe a Inscrição Municipal do prestador."),
        ["E61"] = ("CPF/CNPJ do tomador inválido.", "Informe um CPF (11 dígitos) ou CNPJ (14 dígitos) válido para o tomador."),
        ["E69"] = ("Quantidade de RPS do lote diferente da informada.", "A QuantidadeRps deve ser igual ao número de RPS da ListaRps."),
        ["E70"] = ("Lote sem RPS.", "Informe ao menos um RPS no lote."),
        ["E71"] = ("Número do lote não informado.", "Informe o número do lote."),
        ["E72"] = ("Número do lote já utilizado.", "Esse número de lote já foi recebido e processado para esse prestador; envie com outro número."),
        ["E73"] = ("RPS repetido no lote.", "Cada RPS deve aparecer uma única vez no lote."),
        ["E74"] = ("CNPJ do prestador do RPS diferente do CNPJ do lote.", "Todos os RPS do lote devem ser do prestador do lote."),
        ["E78"] = ("NFS-e inexistente para o prestador informado.", "Verifique o número da NFS-e e o prestador."),
        ["E79"] = ("Essa NFS-e já está cancelada.", "Não é possível cancelar ou substituir uma NFS-e cancelada."),
        ["E80"] = ("Código de cancelamento não informado.", "Informe o código de cancelamento."),
        ["E86"] = ("Número do protocolo informado não existe.", "Verifique o protocolo do lote."),
        ["E90"] = ("Nenhuma NFS-e encontrada para os critérios informados.", "Verifique a faixa, o número ou o período."),
    };

    static Msg Erro(string codigo, string detalhe = null) =>
        new() { Codigo = codigo, Mensagem = Erros[codigo].Item1 + (detalhe == null ? "" : " " + detalhe), Correcao = Erros[codigo].Item2 };

    XElement Abrasf(XElement req)
    {
        var a = new Abr(this, req.Name.Namespace);
        var tipo = req.Name.LocalName;
        var resp = tipo.Replace("Envio", "Resposta");
        try
        {
            return tipo switch
            {
                "EnviarLoteRpsEnvio" or "EnviarLoteRpsSincronoEnvio" or "GerarNfseEnvio" => a.Enviar(req, resp),
                "ConsultarSituacaoLoteRpsEnvio" => a.Situacao(req, resp),
                "ConsultarLoteRpsEnvio" => a.ConsultarLote(req, resp),
                "ConsultarNfseRpsEnvio" => a.ConsultarRps(req, resp),
                "ConsultarNfseEnvio" or "ConsultarNfseFaixaEnvio" or "ConsultarNfseServicoPrestadoEnvio" => a.ConsultarNfse(req, resp),
                "CancelarNfseEnvio" => a.Cancelar(req, resp),
                "SubstituirNfseEnvio" => a.Substituir(req, resp),
                "ConsultarAtividadesEnvio" => Atividades(req, resp), // Sil.cs
                "ConsultarNfseServicoTomadoEnvio" => a.ConsultarTomado(req, resp), // AbrasfVariantes.cs
                _ => throw new InvalidOperationException($"Operação {tipo} não suportada."),
            };
        }
        finally { Gravar(); }
    }

    // One ABRASF request, answered in the namespace of the request's document.
    partial class Abr(Servicos s, XNamespace ns)
    {
        XElement E(string nome, params object[] c) => new(ns + nome, c);

        XElement Falha(string resp, IEnumerable<Msg> erros) =>
            E(resp, E("ListaMensagemRetorno", erros.Select(m => E("MensagemRetorno", E("Codigo", m.Codigo), E("Mensagem", m.Mensagem), E("Correcao", m.Correcao)))));

        static string CnpjDe(XElement e) => e == null ? "" : V(e, "Cnpj") is var c && c != "" ? c : V(e, "Cpf");

        static XElement Inf(XElement rps) => rps.Elements().FirstOrDefault(x => x.Name.LocalName is "InfDeclaracaoPrestacaoServico" or "InfRps");

        // Checks one RPS; returns the note to issue (not yet numbered) or adds errors.
        Nota LerRps(XElement rps, string cnpjLote, List<Msg> erros, HashSet<string> vistos)
        {
            // An ABRASF service checks the document against the standard's XML Schema. This stub
            // checks only the fields read below, so an RPS that the schema would reject can still
            // be issued here.
            var inf = Inf(rps);
            var id = D(inf, "IdentificacaoRps");
            var n = new Nota
            {
                Familia = "abrasf", Ns = ns.NamespaceName, Versao = inf.Name.LocalName == "InfRps" ? "1.00" : "2.0x",
                RpsNumero = Filho(id, "Numero"), RpsSerie = Filho(id, "Serie"), RpsTipo = Filho(id, "Tipo"),
                Xml = SemAssinatura(inf).ToString(SaveOptions.DisableFormatting),
            };
            var rotulo = $"(RPS {n.RpsNumero}/{n.RpsSerie})";
            var prest = inf.Elements().FirstOrDefault(x => x.Name.LocalName == "Prestador");
            n.Cnpj = Digitos(CnpjDe(prest));
            n.Im = V(prest, "InscricaoMunicipal");
            var valores = D(inf, "Servico", "Valores");
            n.Valor = Dec(V(valores, "ValorServicos"));
            n.Aliquota = V(valores, "Aliquota");
            var aliq = Dec(n.Aliquota);
            n.Iss = V(valores, "ValorIss") != "" ? Dec(V(valores, "ValorIss")) : Math.Round(n.Valor * (aliq > 1 ? aliq / 100 : Math.Max(aliq, 0)), 2);
            var toma = inf.Elements().FirstOrDefault(x => x.Name.LocalName is "Tomador" or "TomadorServico");
            n.Tomador = Filho(toma, "RazaoSocial");
            n.Municipio = V(inf, "Servico", "CodigoMunicipio");
            if (n.RpsNumero == "") erros.Add(Erro("E11", rotulo));
            if (n.Cnpj == "") erros.Add(Erro("E46", rotulo));
            else if (!CnpjValido(n.Cnpj)) erros.Add(Erro("E47", rotulo));
            else if (cnpjLote != null && n.Cnpj != cnpjLote) erros.Add(Erro("E74", rotulo));
            if (n.Valor <= 0) erros.Add(Erro("E18", rotulo));
            if (!ServicoInformado(inf)) erros.Add(Erro("E23", rotulo)); // AbrasfVariantes.cs
            if (V(inf, "Discriminacao") == "") erros.Add(Erro("E41", rotulo));
            var idToma = D(toma, "CpfCnpj");
            if (idToma != null && !(Digitos(V(idToma, "Cnpj")).Length == 14 || Digitos(V(idToma, "Cpf")).Length == 11))
                erros.Add(Erro("E61", rotulo));
            if (!vistos.Add($"{n.RpsNumero}|{n.RpsSerie}|{n.RpsTipo}")) erros.Add(Erro("E73", rotulo));
            else if (s.db.Notas.Any(x => x.Familia == "abrasf" && x.Cnpj == n.Cnpj && x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie && x.RpsTipo == n.RpsTipo))
                erros.Add(Erro("E10", rotulo));
            return n;
        }

        Nota Emitir(Nota n, string protocolo)
        {
            n.Numero = ++s.db.UltimaNota;
            n.Codigo = CodigoVerificacao();
            n.Emissao = DateTime.Now;
            n.Protocolo = protocolo;
            s.db.Notas.Add(n);
            return n;
        }

        public XElement Enviar(XElement req, string resp)
        {
            var erros = new List<Msg>();
            var gerar = req.Name.LocalName == "GerarNfseEnvio";
            var lote = D(req, "LoteRps");
            var rpsList = req.Descendants().Where(x => x.Name.LocalName == "Rps" && Inf(x) != null).ToList();
            string numeroLote = null, cnpj = null;
            if (!gerar)
            {
                if (lote == null) return Falha(resp, [Erro("E71")]);
                numeroLote = Filho(lote, "NumeroLote");
                var ident = lote.Elements().FirstOrDefault(x => x.Name.LocalName == "Prestador") ?? lote;
                cnpj = Digitos(ident.Elements().Any(x => x.Name.LocalName == "CpfCnpj") ? CnpjDe(ident.Elements().First(x => x.Name.LocalName == "CpfCnpj")) : Filho(ident, "Cnpj"));
                if (numeroLote == "") erros.Add(Erro("E71"));
                if (cnpj == "") erros.Add(Erro("E46"));
                else if (!CnpjValido(cnpj)) erros.Add(Erro("E47"));
                // The lot's InscricaoMunicipal is required by 1.00 (Cnpj) only; 2.0x (CpfCnpj) makes it optional.
                if (Filho(ident, "InscricaoMunicipal") == "" && !ident.Elements().Any(x => x.Name.LocalName == "CpfCnpj")) erros.Add(Erro("E50"));
                if (rpsList.Count == 0) erros.Add(Erro("E70"));
                else if (Filho(lote, "QuantidadeRps") != rpsList.Count.ToString()) erros.Add(Erro("E69"));
                if (s.db.Lotes.Any(l => l.Familia == "abrasf" && l.Cnpj == cnpj && l.NumeroLote == numeroLote && l.Situacao == 4))
                    erros.Add(Erro("E72", $"(lote {numeroLote})"));
                if (erros.Count > 0) return Falha(resp, erros);
            }
            else if (rpsList.Count == 0) return Falha(resp, [Erro("E70")]);
            else if (V(rpsList[0], "Prestador", "InscricaoMunicipal") == "") erros.Add(Erro("E50"));

            var vistos = new HashSet<string>();
            var notas = rpsList.Select(r => LerRps(r, cnpj, erros, vistos)).ToList();
            var sincrono = req.Name.LocalName != "EnviarLoteRpsEnvio";
            if (sincrono && erros.Count > 0) return Falha(resp, erros);

            var l = new Lote { Familia = "abrasf", Protocolo = s.NovoProtocolo(), NumeroLote = numeroLote ?? "", Cnpj = cnpj ?? notas[0].Cnpj, Recebimento = DateTime.Now };
            s.db.Lotes.Add(l);
            // In the ABRASF standard an asynchronous lot can be in situation 1 (not received) or 2
            // (not processed) before it is processed. This stub processes the lot when it arrives,
            // so a later situation query only ever sees 3 or 4.
            if (erros.Count > 0) { l.Situacao = 3; l.Erros = erros; }
            else { l.Situacao = 4; l.Notas = notas.Select(n => Emitir(n, l.Protocolo).Numero).ToList(); }

            var dataRec = l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss");
            if (gerar) return E(resp, E("ListaNfse", notas.Select(n => CompNfse(n))));
            if (!sincrono) return E(resp, E("NumeroLote", l.NumeroLote), E("DataRecebimento", dataRec), E("Protocolo", l.Protocolo));
            return E(resp, E("NumeroLote", l.NumeroLote), E("DataRecebimento", dataRec), E("Protocolo", l.Protocolo), E("ListaNfse", notas.Select(n => CompNfse(n))));
        }

        // By protocol; layouts that ask by lot number instead (RioBranco's ConsultarLoteRpsEnvio) get the requester's lot.
        Lote LoteDe(XElement req) => V(req, "Protocolo") is var p && p != ""
            ? s.db.Lotes.FirstOrDefault(l => l.Familia == "abrasf" && l.Protocolo == p)
            : s.db.Lotes.LastOrDefault(l => l.Familia == "abrasf" && l.NumeroLote == V(req, "NumeroLote") && l.NumeroLote != "" && l.Cnpj == Digitos(V(req, "Cnpj")));

        public XElement Situacao(XElement req, string resp)
        {
            var l = LoteDe(req);
            return l == null ? Falha(resp, [Erro("E86")]) : E(resp, E("NumeroLote", l.NumeroLote), E("Situacao", l.Situacao));
        }

        public XElement ConsultarLote(XElement req, string resp)
        {
            var l = LoteDe(req);
            if (l == null) return Falha(resp, [Erro("E86")]);
            if (l.Situacao == 3) return Falha(resp, l.Erros);
            return E(resp, E("Situacao", l.Situacao), E("ListaNfse", l.Notas.Select(n => CompNfse(s.db.Notas.First(x => x.Familia == "abrasf" && x.Numero == n)))));
        }

        static string CnpjPrestador(XElement req)
        {
            var p = D(req, "Prestador") ?? D(req, "IdentificacaoNfse");
            return Digitos(p == null ? "" : V(p, "Cnpj") is var c && c != "" ? c : V(p, "Cpf"));
        }

        public XElement ConsultarRps(XElement req, string resp)
        {
            var id = D(req, "IdentificacaoRps");
            var cnpj = CnpjPrestador(req);
            // Sigep's layout leaves the Serie out, as it does the Tipo elsewhere: the RPS of any series.
            var n = s.db.Notas.LastOrDefault(x => x.Familia == "abrasf" && x.RpsNumero == Filho(id, "Numero") && (Filho(id, "Serie") == "" || x.RpsSerie == Filho(id, "Serie"))
                                                   && (Filho(id, "Tipo") == "" || x.RpsTipo == Filho(id, "Tipo")) && (cnpj == "" || x.Cnpj == cnpj));
            return n == null ? Falha(resp, [Erro("E4", $"(RPS {Filho(id, "Numero")}/{Filho(id, "Serie")})")]) : E(resp, CompNfse(n));
        }

        public XElement ConsultarNfse(XElement req, string resp)
        {
            var cnpj = CnpjPrestador(req);
            long.TryParse(V(req, "NumeroNfseInicial") is var i && i != "" ? i : V(req, "NumeroNfse"), out var ini);
            long.TryParse(V(req, "NumeroNfseFinal") is var f && f != "" ? f : ini.ToString(), out var fim);
            DateTime.TryParse(V(req, "DataInicial"), Inv, DateTimeStyles.None, out var di);
            var temData = DateTime.TryParse(V(req, "DataFinal"), Inv, DateTimeStyles.None, out var df);
            var notas = s.db.Notas.Where(x => x.Familia == "abrasf" && (cnpj == "" || x.Cnpj == cnpj)
                                              && (ini == 0 || (x.Numero >= ini && x.Numero <= fim))
                                              && (!temData || (x.Emissao.Date >= di.Date && x.Emissao.Date <= df.Date))).ToList();
            return notas.Count == 0 ? Falha(resp, [Erro("E90")]) : E(resp, E("ListaNfse", notas.Select(n => CompNfse(n))));
        }

        (Nota, Msg) NotaPedido(XElement pedido)
        {
            var idn = D(pedido, "IdentificacaoNfse");
            long.TryParse(V(idn, "Numero"), out var num);
            var cnpj = Digitos(V(idn, "Cnpj") is var c && c != "" ? c : V(idn, "Cpf"));
            var n = s.db.Notas.FirstOrDefault(x => x.Familia == "abrasf" && x.Numero == num && (cnpj == "" || x.Cnpj == cnpj));
            if (n == null) return (null, Erro("E78", $"(NFS-e {V(idn, "Numero")})"));
            if (n.Cancelamento != null) return (n, Erro("E79", $"(NFS-e {n.Numero})"));
            if (V(pedido, "CodigoCancelamento") == "") return (n, Erro("E80"));
            return (n, null);
        }

        void Cancelar(Nota n, XElement pedido)
        {
            n.Cancelamento = DateTime.Now;
            n.CodigoCancelamento = V(pedido, "CodigoCancelamento");
        }

        public XElement Cancelar(XElement req, string resp)
        {
            var pedido = D(req, "Pedido") ?? req;
            var (n, erro) = NotaPedido(pedido);
            if (erro != null) return Falha(resp, [erro]);
            Cancelar(n, pedido);
            var conf = Confirmacao(n);
            return n.Versao == "1.00" ? E(resp, E("Cancelamento", conf)) : E(resp, E("RetCancelamento", E("NfseCancelamento", conf)));
        }

        public XElement Substituir(XElement req, string resp)
        {
            var pedido = D(req, "Pedido");
            var (antiga, erro) = NotaPedido(pedido);
            if (erro != null) return Falha(resp, [erro]);
            var erros = new List<Msg>();
            var rps = req.Descendants().FirstOrDefault(x => x.Name.LocalName == "Rps" && Inf(x) != null);
            if (rps == null) return Falha(resp, [Erro("E70")]);
            var nova = LerRps(rps, antiga.Cnpj, erros, new HashSet<string>());
            if (erros.Count > 0) return Falha(resp, erros);
            Cancelar(antiga, pedido);
            Emitir(nova, antiga.Protocolo);
            antiga.SubstituidaPor = nova.Numero;
            return E(resp, E("RetSubstituicao",
                E("NfseSubstituida", CompNfse(antiga, false)),
                E("NfseSubstituidora", CompNfse(nova))));
        }

        XElement Confirmacao(Nota n)
        {
            var pedido = E("Pedido", E("InfPedidoCancelamento", new XAttribute("Id", "Id" + n.Numero),
                E("IdentificacaoNfse", E("Numero", n.Numero), n.Versao == "1.00" ? E("Cnpj", n.Cnpj) : E("CpfCnpj", E("Cnpj", n.Cnpj)),
                    E("InscricaoMunicipal", n.Im), E("CodigoMunicipio", n.Municipio)),
                E("CodigoCancelamento", n.CodigoCancelamento)));
            var quando = n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:ss");
            // webpublico's 2.03 layout (RioBranco) names the confirmation ConfirmacaoCancelamento.
            return E((n.Ns ?? "").Contains("webpublico") ? "ConfirmacaoCancelamento" : "Confirmacao", pedido, n.Versao == "1.00" ? E("DataHoraCancelamento", quando) : E("DataHora", quando));
        }

        // The NFS-e: one InfNfse, one IdentificacaoRps and one Valores/ValoresNfse per CompNfse
        // (the program's parser walks those tables with one index).
        XElement CompNfse(Nota n, bool comSubstituicao = true)
        {
            XNamespace orig = n.Ns;
            var inf = XElement.Parse(n.Xml);
            foreach (var x in inf.DescendantsAndSelf()) x.Name = ns + x.Name.LocalName;
            inf.Attributes().Where(a => a.IsNamespaceDeclaration).Remove();
            foreach (var x in inf.Descendants()) x.Attributes().Where(a => a.IsNamespaceDeclaration).Remove();
            // The program's DataSet reader cannot take Endereco/Endereco: the street line is left out.
            inf.Descendants().Where(x => x.Name.LocalName == "Endereco" && x.Parent.Name.LocalName == "Endereco").Remove();
            var ident = E("IdentificacaoPrestador", n.Versao == "1.00" ? E("Cnpj", n.Cnpj) : E("CpfCnpj", E("Cnpj", n.Cnpj)), E("InscricaoMunicipal", n.Im));
            XElement infNfse;
            if (n.Versao == "1.00")
            {
                var partes = inf.Elements().Where(x => x.Name.LocalName is not ("Status" or "Prestador")).Select(x =>
                    x.Name.LocalName == "Tomador" ? new XElement(ns + "TomadorServico", x.Attributes(), x.Nodes())
                    : x.Name.LocalName == "DataEmissao" ? E("DataEmissaoRps", x.Value) : x);
                infNfse = E("InfNfse", new XAttribute("Id", "nfse" + n.Numero), E("Numero", n.Numero), E("CodigoVerificacao", n.Codigo),
                    E("DataEmissao", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")), partes, E("PrestadorServico", ident), E("OrgaoGerador", E("CodigoMunicipio", n.Municipio)));
            }
            else
            {
                foreach (var t in inf.Elements().Where(x => x.Name.LocalName == "Tomador").ToList()) t.Name = ns + "TomadorServico";
                infNfse = E("InfNfse", new XAttribute("Id", "nfse" + n.Numero), E("Numero", n.Numero), E("CodigoVerificacao", n.Codigo),
                    E("DataEmissao", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")),
                    E("ValoresNfse", E("BaseCalculo", F2(n.Valor)), n.Aliquota != "" ? E("Aliquota", n.Aliquota) : null, E("ValorIss", F2(n.Iss)), E("ValorLiquidoNfse", F2(n.Valor))),
                    E("PrestadorServico", ident), E("OrgaoGerador", E("CodigoMunicipio", n.Municipio)),
                    E("DeclaracaoPrestacaoServico", inf));
            }
            return E("CompNfse", E("Nfse", new XAttribute("versao", n.Versao == "1.00" ? "1.00" : "2.04"), infNfse),
                n.Cancelamento != null ? E("NfseCancelamento", Confirmacao(n)) : null,
                comSubstituicao && n.SubstituidaPor != null ? E("NfseSubstituicao", E("SubstituicaoNfse", E("NfseSubstituidora", n.SubstituidaPor))) : null);
        }
    }

    // ------------------------------------------------------------------ national standard (REST)
    static readonly JsonSerializerOptions JsonOpc = new() { Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping };

    static Resposta Json(int status, JsonNode corpo) => new(status, "application/json; charset=utf-8", corpo.ToJsonString(JsonOpc));

    static JsonObject ErroNac(string codigo, string descricao, string complemento = null) =>
        new() { ["tipoAmbiente"] = 2, ["versaoAplicativo"] = "StandIn-1.0", ["dataHoraProcessamento"] = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:sszzz"),
                ["erros"] = new JsonArray(new JsonObject { ["Codigo"] = codigo, ["Descricao"] = descricao, ["Complemento"] = complemento }) };

    static string Gzip64(string xml)
    {
        using var ms = new MemoryStream();
        using (var gz = new GZipStream(ms, CompressionLevel.Optimal)) gz.Write(Encoding.UTF8.GetBytes(xml));
        return Convert.ToBase64String(ms.ToArray());
    }

    static string Gunzip64(string b64)
    {
        using var gz = new GZipStream(new MemoryStream(Convert.FromBase64String(b64)), CompressionMode.Decompress);
        using var r = new StreamReader(gz, Encoding.UTF8);
        return r.ReadToEnd();
    }

    // The program tells errors from success by the bare text "erro" in the body, so a success body
    // must not carry it, not even by chance inside the base64: trailing blanks change the bytes.
    static string Gzip64SemErro(string xml)
    {
        var b = Gzip64(xml);
        for (var i = 1; b.Contains("erro", StringComparison.Ordinal) && i < 50; i++) b = Gzip64(xml + new string(' ', i));
        return b;
    }

    Resposta Nacional(string metodo, string caminho, string corpo)
    {
        Match m;
        if ((m = Regex.Match(caminho, @"/cnpj/(\d+)/?$")).Success)
        {
            var cnpj = m.Groups[1].Value;
            if (!CnpjValido(cnpj)) return Json(400, new JsonObject { ["status"] = 400, ["titulo"] = "Requisição inválida", ["detalhes"] = $"CNPJ {cnpj} inválido" });
            // The public CNPJ lookup answers from the federal company registry. This stub answers
            // "Sim" for MEI and Simples only when the CNPJ is listed in mei.txt beside the data
            // file. Its reply holds only the root, the simples block and the establishment's CNPJ.
            var meis = File.Exists(Path.Combine(Path.GetDirectoryName(arquivo), "mei.txt")) ? File.ReadAllLines(Path.Combine(Path.GetDirectoryName(arquivo), "mei.txt")).Select(Digitos).ToHashSet() : new HashSet<string>();
            var mei = meis.Contains(cnpj);
            return Json(200, new JsonObject { ["cnpj_raiz"] = cnpj[..8], ["simples"] = new JsonObject { ["simples"] = mei ? "Sim" : "Não", ["mei"] = mei ? "Sim" : "Não" },
                                              ["estabelecimento"] = new JsonObject { ["cnpj"] = cnpj } });
        }
        if ((m = Regex.Match(caminho, @"/parametros_municipais/(\d+)/convenio/?$", RegexOptions.IgnoreCase)).Success)
        {
            if (m.Groups[1].Value.Length != 7) return Json(404, new JsonObject { ["erro"] = new JsonObject { ["codigo"] = "E404", ["descricao"] = "Município não encontrado" } });
            // Every municipality with a valid code adheres here, except those listed in sem-convenio.txt.
            var lista = Path.Combine(Path.GetDirectoryName(arquivo), "sem-convenio.txt");
            var adere = !(File.Exists(lista) && File.ReadAllLines(lista).Select(Digitos).Contains(m.Groups[1].Value));
            return new Resposta(200, "application/json; charset=utf-8",
                $"{{\"mensagem\": \"Parâmetros do convênio\", \"parametrosConvenio\": {{\"codigoMunicipio\": {m.Groups[1].Value}, \"aderenteAmbienteNacional\": {(adere ? 1 : 0)}, \"aderenteEmissorNacional\": {(adere ? 1 : 0)}, \"situacaoEmissaoPadraoContribuintesRFB\": 1}}}}");
        }
        lock (trava)
        {
            try
            {
                if ((m = Regex.Match(caminho, @"/nfse/([^/]+)/eventos/?$", RegexOptions.IgnoreCase)).Success && metodo == "POST")
                    return EventoNac(m.Groups[1].Value, corpo);
                if ((m = Regex.Match(caminho, @"/nfse/([^/]+)/?$", RegexOptions.IgnoreCase)).Success && metodo == "GET")
                {
                    var n = db.Notas.FirstOrDefault(x => x.Familia == "nacional" && x.Codigo == m.Groups[1].Value);
                    return n == null ? Json(404, new JsonObject { ["erro"] = new JsonObject { ["codigo"] = "E2220", ["descricao"] = "NFS-e não encontrada para a chave de acesso informada." } })
                                     : Json(200, NfseNac(n));
                }
                if (Regex.IsMatch(caminho, @"/nfse/?$", RegexOptions.IgnoreCase))
                    return metodo == "POST" ? EmitirNac(corpo) : Json(405, ErroNac("E0001", "Método não permitido: a emissão é um POST com o DPS em dpsXmlGZipB64."));
                return Json(404, ErroNac("E0002", $"Recurso {caminho} não encontrado."));
            }
            finally { Gravar(); }
        }
    }

    static JsonObject NfseNac(Nota n) => new()
    {
        ["tipoAmbiente"] = 2, ["versaoAplicativo"] = "StandIn-1.0", ["dataHoraProcessamento"] = n.Emissao.ToString("yyyy-MM-ddTHH:mm:sszzz"),
        ["idDps"] = XElement.Parse(n.Xml).Descendants().First(x => x.Name.LocalName == "infDPS").Attribute("Id")?.Value,
        ["chaveAcesso"] = n.Codigo, ["nfseXmlGZipB64"] = Gzip64SemErro(n.Xml),
    };

    static string CampoJson(string corpo, string nome)
    {
        try { return JsonNode.Parse(corpo)?[nome]?.GetValue<string>(); } catch { return null; }
    }

    Resposta EmitirNac(string corpo)
    {
        var b64 = CampoJson(corpo, "dpsXmlGZipB64");
        if (string.IsNullOrWhiteSpace(b64)) return Json(400, ErroNac("E0003", "Campo dpsXmlGZipB64 não informado."));
        XElement dps;
        try { dps = XDocument.Parse(Gunzip64(b64)).Root; }
        catch (Exception ex) { return Json(400, ErroNac("E0004", "DPS não pôde ser descompactado ou lido.", ex.Message)); }
        XNamespace ns = "http://www.sped.fazenda.gov.br/nfse";
        var inf = D(dps, "infDPS");
        if (dps.Name.LocalName != "DPS" || inf == null) return Json(400, ErroNac("E0005", "Documento não é um DPS (DPS/infDPS)."));
        var id = inf.Attribute("Id")?.Value ?? "";
        var cnpj = V(inf, "prest", "CNPJ");
        var toma = D(inf, "toma");
        var erros = new JsonArray();
        void Err(string c, string d, string comp = null) => erros.Add(new JsonObject { ["Codigo"] = c, ["Descricao"] = d, ["Complemento"] = comp });
        if (!Regex.IsMatch(id, @"^DPS\d{42}$")) Err("E0006", "Identificador do DPS (infDPS/@Id) fora do formato DPS + município + tipo + inscrição + série + número.", id);
        if (!CnpjValido(cnpj)) Err("E0007", "CNPJ do prestador não informado ou inválido.", cnpj);
        if (V(inf, "nDPS") == "" || V(inf, "serie") == "") Err("E0008", "Série e número do DPS são obrigatórios.");
        if (toma != null && !(Digitos(Filho(toma, "CNPJ")).Length == 14 || Digitos(Filho(toma, "CPF")).Length == 11)) Err("E0009", "CPF/CNPJ do tomador inválido.");
        var valor = Dec(V(inf, "valores", "vServPrest", "vServ"));
        if (valor <= 0) Err("E0010", "Valor do serviço (vServ) deve ser maior que zero.");
        if (V(inf, "cServ", "cTribNac") == "") Err("E0011", "Código de tributação nacional (cTribNac) não informado.");
        if (db.Notas.Any(x => x.Familia == "nacional" && x.Cnpj == cnpj && x.RpsSerie == V(inf, "serie") && x.RpsNumero == V(inf, "nDPS")))
            Err("E0014", "Conjunto de série e número do DPS já utilizado para a emissão de uma NFS-e.", id);
        Nota antiga = null;
        var subst = D(inf, "subst");
        if (subst != null)
        {
            var ch = V(subst, "chSubstda");
            antiga = db.Notas.FirstOrDefault(x => x.Familia == "nacional" && x.Codigo == ch);
            if (antiga == null) Err("E0020", "NFS-e a substituir não encontrada.", ch);
            else if (antiga.Cancelamento != null) Err("E0021", "NFS-e a substituir já está cancelada ou substituída.", ch);
        }
        if (erros.Count > 0)
        {
            var e = ErroNac("", ""); e["idDPS"] = id; e["erros"] = erros;
            return Json(400, e);
        }
        var n = new Nota { Familia = "nacional", Numero = ++db.UltimaNota, Emissao = DateTime.Now, Cnpj = cnpj, RpsSerie = V(inf, "serie"), RpsNumero = V(inf, "nDPS"), Valor = valor,
                           Municipio = V(inf, "cLocEmi"), Tomador = V(toma, "xNome") };
        var cnum = RandomNumberGenerator.GetInt32(100000000, 999999999).ToString();
        var chave = $"{n.Municipio.PadLeft(7, '0')[..7]}12{cnpj}{n.Numero:D13}{n.Emissao:yyMM}{cnum}";
        var soma = chave.Reverse().Select((c, i) => (c - '0') * (2 + i % 8)).Sum() % 11;
        n.Codigo = chave + (soma < 2 ? 0 : 11 - soma);
        var aliq = Dec(V(inf, "trib", "tribMun", "pAliq"));
        n.Iss = Math.Round(valor * Math.Max(aliq, 0) / 100, 2);
        var semAssinatura = SemAssinatura(dps);
        n.Xml = new XElement(ns + "NFSe", new XAttribute("versao", "1.00"),
            new XElement(ns + "infNFSe", new XAttribute("Id", "NFS" + n.Codigo),
                new XElement(ns + "xLocEmi", n.Municipio), new XElement(ns + "nNFSe", n.Numero), new XElement(ns + "cLocIncid", V(inf, "cLocPrestacao")),
                new XElement(ns + "verAplic", "StandIn-1.0"), new XElement(ns + "ambGer", "2"), new XElement(ns + "tpEmis", "1"), new XElement(ns + "cStat", "100"),
                new XElement(ns + "dhProc", n.Emissao.ToString("yyyy-MM-ddTHH:mm:sszzz")), new XElement(ns + "nDFSe", n.Numero),
                new XElement(ns + "emit", new XElement(ns + "CNPJ", cnpj)),
                new XElement(ns + "valNFSe", new XElement(ns + "vBC", F2(valor)), aliq > 0 ? new XElement(ns + "pAliqAplic", F2(aliq)) : null,
                    new XElement(ns + "vISSQN", F2(n.Iss)), new XElement(ns + "vLiq", F2(valor))),
                semAssinatura)).ToString(SaveOptions.DisableFormatting);
        db.Notas.Add(n);
        if (antiga != null) { antiga.Cancelamento = DateTime.Now; antiga.SubstituidaPor = n.Numero; antiga.CodigoCancelamento = "substituicao"; }
        return Json(201, NfseNac(n));
    }

    Resposta EventoNac(string chave, string corpo)
    {
        var b64 = CampoJson(corpo, "pedidoRegistroEventoXmlGZipB64");
        if (string.IsNullOrWhiteSpace(b64)) return Json(400, ErroNac("E0003", "Campo pedidoRegistroEventoXmlGZipB64 não informado."));
        XElement ped;
        try { ped = XDocument.Parse(Gunzip64(b64)).Root; }
        catch (Exception ex) { return Json(400, ErroNac("E0004", "Pedido de evento não pôde ser descompactado ou lido.", ex.Message)); }
        var inf = D(ped, "infPedReg");
        if (inf == null) return Json(400, ErroNac("E0005", "Documento não é um pedido de registro de evento (pedRegEvento/infPedReg)."));
        var ch = V(inf, "chNFSe");
        var n = db.Notas.FirstOrDefault(x => x.Familia == "nacional" && (x.Codigo == chave || x.Codigo == ch));
        if (n == null) return Json(404, ErroNac("E2220", "NFS-e não encontrada para a chave de acesso informada.", chave));
        if (ch != n.Codigo) return Json(400, ErroNac("E0840", "Chave de acesso do pedido (chNFSe) diferente da chave da URL.", ch));
        if (Digitos(V(inf, "CNPJAutor")) != n.Cnpj) return Json(400, ErroNac("E0841", "Autor do evento não é o emitente da NFS-e.", V(inf, "CNPJAutor")));
        if (D(inf, "e101101") == null) return Json(400, ErroNac("E0842", "Tipo de evento não suportado: esperado e101101 (cancelamento)."));
        if (n.Cancelamento != null) return Json(400, ErroNac("E0843", "NFS-e já cancelada ou substituída.", n.Codigo));
        if (V(inf, "cMotivo") == "" || V(inf, "xMotivo").Length < 15) return Json(400, ErroNac("E0844", "Motivo do cancelamento (cMotivo/xMotivo com ao menos 15 caracteres) não informado.", V(inf, "xMotivo")));
        n.Cancelamento = DateTime.Now;
        n.CodigoCancelamento = V(inf, "cMotivo");
        XNamespace ns = "http://www.sped.fazenda.gov.br/nfse";
        var evento = new XElement(ns + "evento", new XAttribute("versao", "1.00"),
            new XElement(ns + "infEvento", new XAttribute("Id", "EVT" + n.Codigo + "1011011"),
                new XElement(ns + "verAplic", "StandIn-1.0"), new XElement(ns + "ambGer", "2"), new XElement(ns + "nSeqEvento", "1"),
                new XElement(ns + "dhProc", n.Cancelamento.Value.ToString("yyyy-MM-ddTHH:mm:sszzz")), new XElement(ns + "nDFe", n.Numero),
                SemAssinatura(ped))).ToString(SaveOptions.DisableFormatting);
        return Json(201, new JsonObject { ["tipoAmbiente"] = 2, ["versaoAplicativo"] = "StandIn-1.0", ["dataHoraProcessamento"] = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:sszzz"),
                                          ["eventoXmlGZipB64"] = Gzip64SemErro(evento) });
    }

    // ------------------------------------------------------------------ CONAM (ws_nfe)
    XElement Conam(string acao, XElement sdt)
    {
        XNamespace ns = "NFe";
        XElement C(string nome, params object[] c) => new(ns + nome, c);
        var mensagens = new List<(string, string)>();
        XElement Saida(string nome, bool ok, params object[] c) =>
            C(nome, C("Retorno", ok ? "true" : "false"), c, C("Messages", mensagens.Select(m => C("Message", C("Id", m.Item1), C("Type", ok ? "Informativo" : "Erro"), C("Description", m.Item2)))));
        try
        {
            var usuario = V(sdt, "Login", "CodigoUsuario");
            var contribuinte = V(sdt, "Login", "CodigoContribuinte");
            if (usuario == "" || contribuinte == "")
            {
                mensagens.Add(("00001", "Login inválido: informe CodigoUsuario e CodigoContribuinte."));
                return Saida(acao switch { "PROCESSARPS" => "Sdt_processarpsout", "CONSULTAPROTOCOLO" => "Sdt_consultaprotocoloout", "CONSULTANOTASPROTOCOLO" => "Sdt_consultanotasprotocoloout", _ => "Sdt_retornocancelanfe" }, false);
            }
            switch (acao)
            {
                case "PROCESSARPS":
                {
                    var rpsl = sdt.Descendants().Where(x => x.Name.LocalName == "Reg20Item").ToList();
                    var cnpj = Digitos(V(sdt, "SDTRPS", "CPFCNPJ"));
                    if (cnpj == "") mensagens.Add(("00010", "CPF/CNPJ do prestador (CPFCNPJ) não informado."));
                    if (rpsl.Count == 0) mensagens.Add(("00011", "Arquivo sem RPS (Reg20)."));
                    if (V(sdt, "Reg90", "QtdRegNormal") is var q && q != "" && q != rpsl.Count.ToString()) mensagens.Add(("00012", $"Quantidade de RPS do Reg90 ({q}) difere do número de Reg20 ({rpsl.Count})."));
                    var notas = new List<Nota>();
                    foreach (var r in rpsl)
                    {
                        var n = new Nota { Familia = "conam", Cnpj = cnpj, RpsNumero = Filho(r, "NumRps"), RpsSerie = Filho(r, "SerRps"), Valor = Dec(Filho(r, "VlNFS")),
                                           Iss = Dec(Filho(r, "VlIss")), Tomador = Filho(r, "RazSocTom"), Versao = Filho(r, "DtEmi"), Xml = SemAssinatura(r).ToString(SaveOptions.DisableFormatting) };
                        if (n.RpsNumero == "") mensagens.Add(("00020", "Número do RPS (NumRps) não informado."));
                        if (n.Valor <= 0) mensagens.Add(("00021", $"RPS {n.RpsNumero}: valor da nota (VlNFS) inválido."));
                        if (Filho(r, "CpfCnpTom") == "") mensagens.Add(("00022", $"RPS {n.RpsNumero}: CPF/CNPJ do tomador não informado."));
                        if (db.Notas.Any(x => x.Familia == "conam" && x.Cnpj == cnpj && x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie) || notas.Any(x => x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie))
                            mensagens.Add(("00023", $"RPS {n.RpsNumero} série {n.RpsSerie} já informado."));
                        notas.Add(n);
                    }
                    if (mensagens.Count > 0) return Saida("Sdt_processarpsout", false);
                    var l = new Lote { Familia = "conam", Protocolo = NovoProtocolo(), Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 5 };
                    foreach (var n in notas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = CodigoVerificacao(); n.Emissao = DateTime.Now; n.Protocolo = l.Protocolo;
                        db.Notas.Add(n); l.Notas.Add(n.Numero);
                    }
                    db.Lotes.Add(l);
                    mensagens.Add(("00000", "Arquivo recebido com sucesso."));
                    return Saida("Sdt_processarpsout", true, C("Protocolo", l.Protocolo));
                }
                case "CONSULTAPROTOCOLO":
                case "CONSULTANOTASPROTOCOLO":
                {
                    var nome = acao == "CONSULTAPROTOCOLO" ? "Sdt_consultaprotocoloout" : "Sdt_consultanotasprotocoloout";
                    var l = db.Lotes.FirstOrDefault(x => x.Familia == "conam" && x.Protocolo == V(sdt, "Protocolo"));
                    if (l == null) { mensagens.Add(("00030", $"Protocolo {V(sdt, "Protocolo")} não encontrado.")); return Saida(nome, false); }
                    var notas = l.Notas.Select(x => db.Notas.First(n => n.Familia == "conam" && n.Numero == x)).ToList();
                    mensagens.Add(("00000", "Protocolo processado."));
                    if (acao == "CONSULTAPROTOCOLO")
                        return Saida(nome, true, C("PrtXSts", l.Situacao), C("PrtCRps_1", notas[0].RpsNumero), C("PrtCRps_2", notas[^1].RpsNumero),
                            C("PrtLPrcIni", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")), C("PrtLFinGrv", l.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")),
                            C("PnfCNfe_1", notas[0].Numero), C("PnfCnfe_2", notas[^1].Numero));
                    return Saida(nome, true, C("Reg20", notas.Select(n => C("Reg20Item", C("NumNf", n.Numero), C("SerNf", "NFE"), C("CodVernf", n.Codigo), C("NumRps", n.RpsNumero),
                        C("DtEmiRPS", n.Versao), C("DtHrGerNf", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")), C("VlNFS", F2(n.Valor)), C("RazSocTom", n.Tomador)))));
                }
                case "CANCELANOTAELETRONICA":
                {
                    var nota = D(sdt, "Nota");
                    long.TryParse(Filho(nota, "NumeroNota"), out var num);
                    var n = db.Notas.FirstOrDefault(x => x.Familia == "conam" && (x.Numero == num || (num == 0 && x.RpsNumero == Filho(nota, "NumeroRps") && x.RpsSerie == Filho(nota, "SerieRPS"))));
                    if (n == null) mensagens.Add(("00040", $"Nota {Filho(nota, "NumeroNota")} não encontrada."));
                    else if (n.Cancelamento != null) mensagens.Add(("00041", $"Nota já está cancelada (nota {n.Numero})."));
                    else if (Filho(nota, "MotivoCancelamento") == "") mensagens.Add(("00042", "Motivo do cancelamento não informado."));
                    if (mensagens.Count > 0) return Saida("Sdt_retornocancelanfe", false);
                    n.Cancelamento = DateTime.Now; n.CodigoCancelamento = Filho(nota, "MotivoCancelamento");
                    mensagens.Add(("00000", $"Nota {n.Numero} cancelada com sucesso."));
                    return Saida("Sdt_retornocancelanfe", true);
                }
                default:
                    mensagens.Add(("00099", $"Ação {acao} não suportada."));
                    return Saida("Sdt_retorno", false);
            }
        }
        finally { Gravar(); }
    }

    // ------------------------------------------------------------------ EL ISSONLINE (RpsServiceService)
    XElement IssOnline(string metodo, string[] arg)
    {
        string A(int i) => i < arg.Length ? arg[i].Trim() : "";
        XElement Ret(params object[] c) => new("return", c);
        XElement Msgs(params string[] m) => Ret(m.Select(x => new XElement("mensagens", x)));
        // The user's queries answer from the lots that user's session sent (last one last).
        var lotes = db.Lotes.Where(l => l.Familia == "elissonline" && l.Usuario != null && l.Usuario == A(0)).ToList();
        var rpsDoUsuario = lotes.SelectMany(l => l.Notas).Select(x => db.Notas.First(n => n.Familia == "elissonline" && n.Numero == x)).Where(n => n.Xml != null).ToList();
        XElement Prestador() => rpsDoUsuario.Count == 0 ? throw new InvalidOperationException($"EL60 - Nenhum lote recebido do usuário {A(0)}: empresa não identificada.")
            : D(XElement.Parse(rpsDoUsuario[^1].Xml), "DadosPrestador");
        IEnumerable<XElement> Campos(XElement p, params (string Nome, string[] Caminho)[] c) => c.Select(x => new XElement(x.Nome, V(p, x.Caminho))).Where(x => x.Value != "");
        // One servicoMunic per code the user's RPS used (the last RPS with it gives the rest).
        XElement ServicosUsados(string campo) => new("Lista", rpsDoUsuario.Select(n => XElement.Parse(n.Xml))
            .SelectMany(r => r.Descendants().Where(x => x.Name.LocalName == "Servico").Select(s => (r, s))).GroupBy(x => Filho(x.s, campo)).Where(g => g.Key != "")
            .Select(g => new XElement("return", new XElement("aliquota", Filho(g.Last().s, "Aliquota")), new XElement("codigo", g.Key),
                new XElement("denominacao", Filho(g.Last().s, "Descricao")), new XElement("retencao", Filho(g.Last().r, "IssRetido")))));
        XElement NotaEl(string nome, Nota n) => new(nome, new XElement("dataProcessamento", n.Emissao.ToString("yyyy-MM-ddTHH:mm:ss")),
            n.SubstituidaPor != null || n.Cancelamento != null ? new XElement("idNfseCancelada", n.Cancelamento != null ? n.Codigo : "") : null,
            new XElement("idNota", n.Codigo), new XElement("idRps", n.RpsNumero), new XElement("numero", n.Numero),
            new XElement("rpsNumero", n.RpsNumero), new XElement("situacao", n.Cancelamento != null ? "C" : "N"));
        try
        {
            switch (metodo)
            {
                case "autenticarContribuinte":
                    if (A(0) == "" || A(1) == "") throw new InvalidOperationException("EL01 - Usuário ou senha não informados.");
                    var token = Convert.ToHexString(RandomNumberGenerator.GetBytes(16));
                    db.Sessoes.Add(A(0) + "|" + token);
                    return Ret(token);
                case "finalizarSessao":
                    db.Sessoes.RemoveAll(sessao => sessao.EndsWith("|" + A(0)));
                    return null;
                case "ValidarLoteRps":
                case "EnviarLoteRpsEnvio":
                {
                    var envio = metodo == "EnviarLoteRpsEnvio";
                    if (envio && !db.Sessoes.Contains(A(0) + "|" + A(1))) return Msgs("EL02 - Sessão inválida: autentique o contribuinte antes de enviar o lote.");
                    XElement lote;
                    try { lote = XDocument.Parse(A(envio ? 2 : 1)).Root; } catch (Exception ex) { return Msgs("EL03 - XML do lote inválido: " + ex.Message); }
                    var erros = new List<string>();
                    var cnpj = Digitos(V(lote, "IdentificacaoPrestador", "CpfCnpj"));
                    var numeroLote = Filho(lote, "NumeroLote");
                    var rpsl = lote.Descendants().Where(x => x.Name.LocalName == "Rps").ToList();
                    if (cnpj == "") erros.Add("EL10 - CPF/CNPJ do prestador não informado.");
                    if (numeroLote == "") erros.Add("EL11 - Número do lote não informado.");
                    if (rpsl.Count == 0) erros.Add("EL12 - Lote sem RPS.");
                    else if (Filho(lote, "QuantidadeRps") != rpsl.Count.ToString()) erros.Add("EL13 - QuantidadeRps difere do número de RPS do lote.");
                    if (envio && db.Lotes.Any(l => l.Familia == "elissonline" && l.Cnpj == cnpj && l.NumeroLote == numeroLote)) erros.Add($"EL14 - Lote {numeroLote} já recebido.");
                    var notas = new List<Nota>();
                    foreach (var r in rpsl)
                    {
                        var n = new Nota { Familia = "elissonline", Cnpj = cnpj, RpsNumero = V(r, "IdentificacaoRps", "Numero"), RpsSerie = V(r, "IdentificacaoRps", "Serie"),
                                           Valor = Dec(V(r, "Valores", "ValorServicos")), Tomador = V(r, "DadosTomador", "RazaoSocial"), Xml = r.ToString(SaveOptions.DisableFormatting) };
                        if (n.RpsNumero == "") erros.Add("EL20 - Número do RPS não informado.");
                        if (n.Valor <= 0) erros.Add($"EL21 - RPS {n.RpsNumero}: valor dos serviços inválido.");
                        if (V(r, "DadosTomador", "IdentificacaoTomador", "CpfCnpj") == "") erros.Add($"EL22 - RPS {n.RpsNumero}: CPF/CNPJ do tomador não informado.");
                        if (db.Notas.Any(x => x.Familia == "elissonline" && x.Cnpj == cnpj && x.RpsNumero == n.RpsNumero && x.RpsSerie == n.RpsSerie)) erros.Add($"EL23 - RPS {n.RpsNumero} já informado.");
                        notas.Add(n);
                    }
                    if (erros.Count > 0) return Msgs(erros.ToArray());
                    if (!envio) return Ret();
                    var lo = new Lote { Familia = "elissonline", Protocolo = NovoProtocolo(), NumeroLote = numeroLote, Cnpj = cnpj, Recebimento = DateTime.Now, Situacao = 4, Usuario = A(0) };
                    foreach (var n in notas)
                    {
                        n.Numero = ++db.UltimaNota; n.Codigo = Convert.ToHexString(RandomNumberGenerator.GetBytes(8)); n.Emissao = DateTime.Now; n.Protocolo = lo.Protocolo;
                        db.Notas.Add(n); lo.Notas.Add(n.Numero);
                    }
                    db.Lotes.Add(lo);
                    return Ret(new XElement("dataRecebimento", lo.Recebimento.ToString("yyyy-MM-ddTHH:mm:ss")), new XElement("numeroProtocolo", lo.Protocolo));
                }
                case "ConsultarSituacaoLoteRpsEnvio":
                case "ConsultarLoteRpsEnvio":
                {
                    var l = db.Lotes.FirstOrDefault(x => x.Familia == "elissonline" && x.Protocolo == A(1));
                    if (l == null) return Msgs($"EL30 - Protocolo {A(1)} não encontrado.");
                    if (metodo == "ConsultarSituacaoLoteRpsEnvio") return Ret(new XElement("situacaoLoteRps", l.Situacao));
                    return Ret(l.Notas.Select(x => NotaEl("notasFiscais", db.Notas.First(n => n.Familia == "elissonline" && n.Numero == x))));
                }
                case "ConsultarNfseRpsEnvio":
                {
                    var n = db.Notas.LastOrDefault(x => x.Familia == "elissonline" && x.RpsNumero == A(0));
                    return n == null ? Msgs($"EL40 - RPS {A(0)} não encontrado.") : Ret(NotaEl("nfeRpsNotaFiscal", n));
                }
                case "ConsultarUltimoLote":
                    return Ret(lotes.Count == 0 ? 0 : long.Parse(lotes[^1].NumeroLote));
                case "ConsultarUltimaRps": // EL's RPS Numero is the year (4) + the sequence (7); the service's int is the sequence
                    return Ret(rpsDoUsuario.Count == 0 ? 0 : long.Parse(rpsDoUsuario[^1].RpsNumero is var ult && ult.Length == 11 ? ult[4..] : ult));
                case "verificarEmpresa":
                {
                    var p = Prestador();
                    var xmls = rpsDoUsuario.Select(n => XElement.Parse(n.Xml)).ToList();
                    return Ret(new XElement("endereco", string.Join(", ", new[] { V(p, "Endereco", "Logradouro"), V(p, "Endereco", "Bairro"), V(p, "Endereco", "Municipio") + "/" + V(p, "Endereco", "Uf"), V(p, "Endereco", "Cep") }.Where(x => x.Trim('/') != ""))),
                        new XElement("numDiasCoversaoRps", 0), // this stand-in converts each RPS on receipt
                        new XElement("utilizaIntermediario", xmls.Any(x => D(x, "DadosIntermediario") != null).ToString().ToLower()),
                        new XElement("utilizaListaCnae", xmls.Any(x => V(x, "CodigoCnae") != "").ToString().ToLower()));
                }
                case "verificarContribuinte":
                    if (A(1) == "") throw new InvalidOperationException("EL01 - Usuário ou senha não informados.");
                    return Ret(Campos(Prestador(), ("bairro", ["Endereco", "Bairro"]), ("cep", ["Endereco", "Cep"]), ("email", ["Contato", "Email"]),
                        ("inscMunic", ["IdentificacaoPrestador", "InscricaoMunicipal"]), ("logradouro", ["Endereco", "Logradouro"]), ("municipio", ["Endereco", "Municipio"]),
                        ("naturezaTributacao", ["NaturezaOperacao"]), ("nomeFantasia", ["NomeFantasia"]), ("numero", ["Endereco", "LogradouroNumero"]),
                        ("optanteSimples", ["OptanteSimplesNacional"]), ("razaoSocial", ["RazaoSocial"]), ("regimeTributacao", ["RegimeEspecialTributacao"]),
                        ("siglaEstado", ["Endereco", "Uf"]), ("telefone", ["Contato", "Telefone"])));
                case "ConsultarCnae":
                    return new("Lista", rpsDoUsuario.Select(n => V(XElement.Parse(n.Xml), "CodigoCnae")).Where(c => c != "").Distinct().Select(c => new XElement("return", new XElement("codigo", c))));
                case "ListarServicos116Municipal":
                    return ServicosUsados("CodigoServico116");
                case "ListarServicosMunicipaisPrestador":
                    return ServicosUsados("CodigoServicoMunicipal");
                case "CancelarNfseEnvio":
                {
                    var n = db.Notas.FirstOrDefault(x => x.Familia == "elissonline" && (x.Codigo == A(1) || x.Numero.ToString() == A(1)));
                    if (n == null) return Msgs($"EL50 - NFS-e {A(1)} não encontrada.");
                    if (n.Cancelamento != null) return Msgs($"EL51 - NFS-e {n.Numero} já está cancelada.");
                    n.Cancelamento = DateTime.Now;
                    return Ret(NotaEl("nfeRpsNotaFiscal", n));
                }
                default:
                    throw new InvalidOperationException($"Operação {metodo} não suportada por este stand-in.");
            }
        }
        finally { Gravar(); }
    }

    // ------------------------------------------------------------------ IPM (multipart form)
    Resposta Ipm(string login, string senha, string cidade, string xml)
    {
        XElement Ret(string codigo, params object[] c) => new("retorno", new XElement("mensagem", new XElement("codigo", codigo)), c);
        Resposta R(XElement e) => new(200, "text/xml; charset=utf-8", "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + e.ToString(SaveOptions.DisableFormatting));
        XElement Dados(Nota n) => new XElement("x", new XElement("numero_nfse", n.Numero), new XElement("serie_nfse", "1"), new XElement("data_nfse", n.Emissao.ToString("dd/MM/yyyy")),
            new XElement("hora_nfse", n.Emissao.ToString("HH:mm:ss")), new XElement("situacao_codigo_nfse", n.Cancelamento != null ? "2" : "1"),
            new XElement("cod_verificador_autenticidade", n.Codigo));
        if (string.IsNullOrWhiteSpace(login) || string.IsNullOrWhiteSpace(senha)) return R(Ret("00100 - Login ou senha nao informados."));
        // cidade null: a Basic login, whose user already names the city.
        if (cidade != null && string.IsNullOrWhiteSpace(cidade)) return R(Ret("00101 - Codigo TOM da cidade nao informado."));
        XElement nfse;
        try { nfse = XDocument.Parse(xml ?? "").Root; } catch (Exception ex) { return R(Ret("00102 - Arquivo f1 ausente ou XML invalido: " + ex.Message)); }
        try
        {
            var pesquisa = D(nfse, "pesquisa");
            if (pesquisa != null)
            {
                var cod = V(pesquisa, "codigo_autenticidade");
                var n = db.Notas.FirstOrDefault(x => x.Familia == "ipm" && x.Codigo == cod);
                return R(n == null ? Ret($"00110 - NFS-e com codigo de autenticidade {cod} nao encontrada.") : Ret("00001 - Sucesso", Dados(n).Elements()));
            }
            var nf = D(nfse, "nf");
            if (V(nf, "situacao") == "C")
            {
                long.TryParse(V(nf, "numero"), out var num);
                var n = db.Notas.FirstOrDefault(x => x.Familia == "ipm" && x.Numero == num && x.Cnpj == Digitos(V(nfse, "prestador", "cpfcnpj")));
                if (n == null) return R(Ret($"00120 - NFS-e {num} nao encontrada para o prestador."));
                if (n.Cancelamento != null) return R(Ret($"00121 - NFS-e {num} ja esta cancelada."));
                n.Cancelamento = DateTime.Now;
                return R(Ret("00001 - Sucesso", Dados(n).Elements()));
            }
            var erros = new List<string>();
            var cnpj = Digitos(V(nfse, "prestador", "cpfcnpj"));
            var ident = V(nfse, "identificador");
            if (cnpj == "") erros.Add("00130 - CPF/CNPJ do prestador nao informado.");
            if (V(nfse, "tomador", "cpfcnpj") == "") erros.Add("00131 - CPF/CNPJ do tomador nao informado.");
            var valor = Dec(V(nf, "valor_total"));
            if (valor <= 0) erros.Add("00132 - Valor total da nota invalido.");
            if (D(nfse, "itens", "lista") == null) erros.Add("00133 - Nota sem itens (itens/lista).");
            if (ident != "" && db.Notas.Any(x => x.Familia == "ipm" && x.Cnpj == cnpj && x.RpsNumero == ident)) erros.Add($"00134 - Identificador {ident} ja utilizado.");
            if (erros.Count > 0) return R(new XElement("retorno", erros.Select(e => new XElement("mensagem", new XElement("codigo", e)))));
            var nota = new Nota { Familia = "ipm", Numero = ++db.UltimaNota, Codigo = CodigoVerificacao() + RandomNumberGenerator.GetString("0123456789", 6), Emissao = DateTime.Now,
                                  Cnpj = cnpj, RpsNumero = ident, Valor = valor, Tomador = V(nfse, "tomador", "nome_razao_social") };
            db.Notas.Add(nota);
            return R(Ret("00001 - Sucesso", Dados(nota).Elements()));
        }
        finally { Gravar(); }
    }
}
