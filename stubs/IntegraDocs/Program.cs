// STAND-IN, not the real services: one small HTTP server for the two hosts that
// Inside.IntegraDocs names.
//  * shortlink.example (RequestShortUrl.URL, https): a real link shortener. POST /api/item {"url": ...}
//    stores the long URL under a new short code in a file and answers with the short link as a
//    JSON string; GET /{code} redirects (302) to the stored long URL.
//  * oraculo.vendorapps.example (OraculoService.Url, http): the licensing lookup. As a licence
//    server's stand-in it ALWAYS refuses: no unit is ever found (404).
// Usage: IntegraDocsStub [--https-port 443] [--http-port 80] [--cert cert.pem] [--key key.pem] [--store links.tsv]
using System.Collections.Concurrent;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

string Arg(string name, string padrao)
{
    var i = Array.IndexOf(args, name);
    return i >= 0 && i + 1 < args.Length ? args[i + 1] : padrao;
}

var httpsPort = int.Parse(Arg("--https-port", "443"));
var httpPort = int.Parse(Arg("--http-port", "80"));
var certFile = Arg("--cert", "/tmp/integradocs-certs/shortlink.crt");
var keyFile = Arg("--key", "/tmp/integradocs-certs/shortlink.key");
var store = Arg("--store", "/tmp/integradocs-links.tsv");

// code -> long URL; the file keeps one "code<TAB>url" line per link.
var links = new ConcurrentDictionary<string, string>();
if (File.Exists(store))
    foreach (var line in File.ReadAllLines(store))
    {
        var parts = line.Split('\t', 2);
        if (parts.Length == 2) links[parts[0]] = parts[1];
    }
var gravar = new object();

var builder = WebApplication.CreateSlimBuilder();
builder.Logging.ClearProviders();
builder.WebHost.ConfigureKestrel(k =>
{
    var cert = X509Certificate2.CreateFromPemFile(certFile, keyFile);
    k.Listen(System.Net.IPAddress.Loopback, httpsPort, o => o.UseHttps(cert));
    k.Listen(System.Net.IPAddress.Loopback, httpPort);
});
var app = builder.Build();

app.MapPost("/api/item", async (HttpRequest req) =>
{
    var body = await System.Text.Json.JsonDocument.ParseAsync(req.Body);
    if (!body.RootElement.TryGetProperty("url", out var u) || !Uri.TryCreate(u.GetString(), UriKind.Absolute, out _))
        return Results.BadRequest("url inválida");
    string code;
    lock (gravar)
    {
        do code = RandomNumberGenerator.GetString("abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", 7);
        while (!links.TryAdd(code, u.GetString()!));
        File.AppendAllText(store, code + "\t" + u.GetString() + "\n");
    }
    return Results.Json($"{req.Scheme}://{req.Host}/{code}");
});

app.MapGet("/api/v1/integraservice/consultaInfoCliente", (string? unidade) =>
    Results.NotFound($"Unidade {unidade} não encontrada."));

app.MapGet("/{code}", (string code) =>
    links.TryGetValue(code, out var url) ? Results.Redirect(url) : Results.NotFound());

Console.WriteLine($"IntegraDocs stand-in: https 127.0.0.1:{httpsPort}, http 127.0.0.1:{httpPort}, links in {store}");
app.Run();
