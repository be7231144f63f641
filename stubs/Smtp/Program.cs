// STAND-IN, not a real mail server: an SMTP sink for the program's e-mail paths. It accepts every
// message and keeps each one as a .eml file (the message as received, after two added header
// lines X-Envelope-From / X-Envelope-To with the SMTP envelope, so Bcc recipients can be seen).
// It offers STARTTLS with the given certificate (System.Net.Mail in the program always asks for
// it) and accepts AUTH LOGIN/PLAIN with any user and password once the connection is encrypted;
// plain connections without AUTH are accepted too (the EASendMail path with SSL=0).
// Usage: SmtpSinkStub [--port 2525] [--cert cert.pem] [--key key.pem] [--dir folder]
using System.Buffers;
using System.Net;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using SmtpServer;
using SmtpServer.Authentication;
using SmtpServer.Mail;
using SmtpServer.Protocol;
using SmtpServer.Storage;

string Arg(string name, string padrao)
{
    var i = Array.IndexOf(args, name);
    return i >= 0 && i + 1 < args.Length ? args[i + 1] : padrao;
}

var port = int.Parse(Arg("--port", "2525"));
var certFile = Arg("--cert", "/tmp/smtp-stand-in/certs/smtp.crt");
var keyFile = Arg("--key", "/tmp/smtp-stand-in/certs/smtp.key");
var dir = Arg("--dir", "/tmp/smtp-stand-in/mail");
Directory.CreateDirectory(dir);

var cert = X509Certificate2.CreateFromPemFile(certFile, keyFile);
var options = new SmtpServerOptionsBuilder()
    .ServerName("localhost")
    .Endpoint(b => b.Endpoint(new IPEndPoint(IPAddress.Loopback, port)).Certificate(cert).AllowUnsecureAuthentication(false)
        .SupportedSslProtocols(SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12 | SslProtocols.Tls13))
    .Build();

var services = new SmtpServer.ComponentModel.ServiceProvider();
services.Add(new PastaMessageStore(dir));
services.Add(new DelegatingUserAuthenticator((user, password) =>
{
    Console.WriteLine($"AUTH {user}");
    return true;
}));

var server = new SmtpServer.SmtpServer(options, services);
server.SessionFaulted += (_, e) => Console.Error.WriteLine($"session faulted: {e.Exception.Message}");
Console.WriteLine($"SMTP sink on 127.0.0.1:{port}, messages in {dir}");
await server.StartAsync(CancellationToken.None);

// Each message becomes yyyyMMddHHmmssfff-N.eml in the folder.
sealed class PastaMessageStore(string dir) : MessageStore
{
    private int _contador;

    public override async Task<SmtpResponse> SaveAsync(ISessionContext context, IMessageTransaction transaction, ReadOnlySequence<byte> buffer, CancellationToken cancellationToken)
    {
        var nome = Path.Combine(dir, $"{DateTime.UtcNow:yyyyMMddHHmmssfff}-{Interlocked.Increment(ref _contador)}.eml");
        var envelope = $"X-Envelope-From: <{Endereco(transaction.From)}>\r\n" +
                       $"X-Envelope-To: {string.Join(", ", transaction.To.Select(m => $"<{Endereco(m)}>"))}\r\n";
        var temporario = nome + ".tmp";
        await using (var arquivo = File.Create(temporario))
        {
            await arquivo.WriteAsync(Encoding.ASCII.GetBytes(envelope), cancellationToken);
            foreach (var parte in buffer)
                await arquivo.WriteAsync(parte, cancellationToken);
        }
        // Renamed when complete, so a reader never sees half a message.
        File.Move(temporario, nome);
        Console.WriteLine($"kept {nome}");
        return SmtpResponse.Ok;
    }

    private static string Endereco(IMailbox? m) => m is null || string.IsNullOrEmpty(m.User) ? "" : $"{m.User}@{m.Host}";
}
