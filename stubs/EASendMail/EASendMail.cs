// A stand-in of the EASendMail SMTP component for this program's build and tests: the members that
// Util/Funcoes.Email.vb uses. SmtpClient.SendMail hands the message to System.Net.Mail.SmtpClient.
// ConnectNormal sends in plain text, ConnectSTARTTLS with EnableSsl; implicit SSL (ConnectDirectSSL)
// and XOAUTH2 are not available through System.Net.Mail and are refused. The licence code given to
// SmtpMail is not checked.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using NetMail = System.Net.Mail;

namespace EASendMail
{
    public enum SmtpConnectType { ConnectNormal, ConnectSTARTTLS, ConnectDirectSSL }

    public enum SmtpAuthType { AuthAuto, AuthXOAUTH2 }

    public class MailAddress
    {
        public MailAddress(string address) { Address = address; }
        public string Address { get; }
        public static implicit operator MailAddress(string address) => new MailAddress(address);
    }

    /// <summary>Addresses; a text converts to one address per part separated by ',' or ';'.</summary>
    public class AddressCollection : List<MailAddress>
    {
        public static implicit operator AddressCollection(string addresses)
        {
            var list = new AddressCollection();
            if (addresses != null)
                list.AddRange(addresses.Split(',', ';').Select(a => a.Trim()).Where(a => a.Length > 0).Select(a => new MailAddress(a)));
            return list;
        }
    }

    public class SmtpServer
    {
        public SmtpServer(string server) { Server = server; }
        public string Server { get; }
        public int Port { get; set; } = 25;
        public string User { get; set; }
        public string Password { get; set; }
        public SmtpAuthType AuthType { get; set; } = SmtpAuthType.AuthAuto;
        public SmtpConnectType ConnectType { get; set; }
    }

    public class SmtpMail
    {
        readonly List<string> attachments = new List<string>();

        public SmtpMail(string licenseCode) { }
        public string Charset { get; set; }
        public MailAddress From { get; set; }
        public AddressCollection To { get; set; } = new AddressCollection();
        public AddressCollection Cc { get; set; } = new AddressCollection();
        public AddressCollection Bcc { get; set; } = new AddressCollection();
        public string Subject { get; set; }
        public string HtmlBody { get; set; }
        /// <summary>Asks for a read receipt (Disposition-Notification-To: the sender).</summary>
        public bool ReadReceipt { get; set; }
        public void AddAttachment(string fileName) { attachments.Add(fileName); }
        internal IReadOnlyList<string> Attachments => attachments;
    }

    public class SmtpClient
    {
        public void SendMail(SmtpServer server, SmtpMail mail)
        {
            if (server.ConnectType == SmtpConnectType.ConnectDirectSSL)
                throw new NotSupportedException("Implicit SSL (ConnectDirectSSL) is not available in this stand-in; use ConnectSTARTTLS or ConnectNormal.");
            if (server.AuthType == SmtpAuthType.AuthXOAUTH2)
                throw new NotSupportedException("XOAUTH2 authentication is not available in this stand-in.");
            var encoding = string.IsNullOrEmpty(mail.Charset) ? Encoding.UTF8 : Encoding.GetEncoding(mail.Charset);
            if (encoding.CodePage == Encoding.UTF8.CodePage) encoding = new UTF8Encoding(false);
            using (var message = new NetMail.MailMessage())
            {
                message.From = new NetMail.MailAddress(mail.From.Address);
                foreach (var a in mail.To) message.To.Add(a.Address);
                foreach (var a in mail.Cc) message.CC.Add(a.Address);
                foreach (var a in mail.Bcc) message.Bcc.Add(a.Address);
                message.Subject = mail.Subject;
                message.SubjectEncoding = encoding;
                message.Body = mail.HtmlBody;
                message.BodyEncoding = encoding;
                message.IsBodyHtml = true;
                if (mail.ReadReceipt) message.Headers.Add("Disposition-Notification-To", mail.From.Address);
                foreach (var file in mail.Attachments) message.Attachments.Add(new NetMail.Attachment(file));
                using (var client = new NetMail.SmtpClient(server.Server, server.Port))
                {
                    client.EnableSsl = server.ConnectType == SmtpConnectType.ConnectSTARTTLS;
                    if (!string.IsNullOrEmpty(server.User) && server.Password != null)
                        client.Credentials = new NetworkCredential(server.User, server.Password);
                    client.Send(message);
                }
            }
        }
    }
}
