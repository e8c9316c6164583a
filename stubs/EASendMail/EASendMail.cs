// Stand-in for the EASendMail SMTP component (SmtpMail, SmtpServer, SmtpClient, MailAddress, SmtpConnectType), as HISMail (011) sends with it, over System.Net.Mail.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Text;

namespace EASendMail
{
    /// <summary>
    /// Only two of EASendMail's connect types are here. The library also has others, such as
    /// ConnectSTARTTLS, ConnectDirectSSL and ConnectTryTLS.
    /// </summary>
    public enum SmtpConnectType
    {
        /// <summary>Plain SMTP.</summary>
        ConnectNormal,

        /// <summary>TLS from the start on port 465, else SMTP switched to TLS by STARTTLS.</summary>
        ConnectSSLAuto
    }

    public class MailAddress
    {
        internal readonly System.Net.Mail.MailAddress Address;

        /// <summary>An address, alone or as "Name &lt;address&gt;".</summary>
        public MailAddress(string address)
        {
            Address = new System.Net.Mail.MailAddress(address);
        }

        public MailAddress(string name, string address)
        {
            Address = new System.Net.Mail.MailAddress(address, name);
        }
    }

    public class SmtpMail
    {
        private readonly List<string> m_attachments = new List<string>();

        /// <summary>
        /// licenseCode is the vendor's licence key. It is taken and not read: the check it served
        /// was the vendor's library's, which is not here.
        /// </summary>
        public SmtpMail(string licenseCode)
        {
            To = new List<MailAddress>();
            Cc = new List<MailAddress>();
            Bcc = new List<MailAddress>();
        }

        public MailAddress From { get; set; }
        public List<MailAddress> To { get; private set; }
        public List<MailAddress> Cc { get; private set; }
        public List<MailAddress> Bcc { get; private set; }
        public string Subject { get; set; }

        /// <summary>The body as plain text; HtmlBody, where set, is sent instead.</summary>
        public string TextBody { get; set; }
        public string HtmlBody { get; set; }

        public void AddAttachment(string fileName)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Attachment not found", fileName);
            m_attachments.Add(fileName);
        }

        internal System.Net.Mail.MailMessage ToMessage()
        {
            var utf8 = new UTF8Encoding(false);
            var message = new System.Net.Mail.MailMessage();
            try
            {
                if (From == null) throw new InvalidOperationException("The mail has no sender");
                message.From = From.Address;
                foreach (MailAddress a in To) message.To.Add(a.Address);
                foreach (MailAddress a in Cc) message.CC.Add(a.Address);
                foreach (MailAddress a in Bcc) message.Bcc.Add(a.Address);
                message.Subject = Subject ?? "";
                message.SubjectEncoding = utf8;
                message.IsBodyHtml = !string.IsNullOrEmpty(HtmlBody);
                message.Body = message.IsBodyHtml ? HtmlBody : TextBody ?? "";
                message.BodyEncoding = utf8;
                foreach (string file in m_attachments) message.Attachments.Add(new System.Net.Mail.Attachment(file));
                return message;
            }
            catch
            {
                message.Dispose();
                throw;
            }
        }

        internal IEnumerable<MailAddress> Recipients()
        {
            foreach (MailAddress a in To) yield return a;
            foreach (MailAddress a in Cc) yield return a;
            foreach (MailAddress a in Bcc) yield return a;
        }
    }

    public class SmtpServer
    {
        internal readonly string Server;
        internal readonly int Port;

        public SmtpServer(string server, int port)
        {
            Server = server;
            Port = port;
        }

        /// <summary>Logs on with these when User is not empty.</summary>
        public string User { get; set; }
        public string Password { get; set; }
        public SmtpConnectType ConnectType { get; set; }
    }

    public class SmtpClient
    {
        /// <summary>Sends the mail; server errors come as exceptions.</summary>
        public void SendMail(SmtpServer server, SmtpMail mail)
        {
            using (System.Net.Mail.MailMessage message = mail.ToMessage())
            {
                if (server.ConnectType == SmtpConnectType.ConnectSSLAuto)
                {
                    TlsSmtp.Send(server, mail, message);
                    return;
                }
                using (var client = new System.Net.Mail.SmtpClient(server.Server, server.Port))
                {
                    if (!string.IsNullOrEmpty(server.User))
                    {
                        client.Credentials = new NetworkCredential(server.User, server.Password ?? "");
                    }
                    client.Send(message);
                }
            }
        }
    }

    /// <summary>
    /// SMTP over TLS: from the first byte on port 465, else after STARTTLS. System.Net.Mail does
    /// not speak the first and, under Mono, offers only TLS 1.0 for the second, so the message
    /// is written by System.Net.Mail to a file and sent through an SslStream here.
    /// </summary>
    internal static class TlsSmtp
    {
        internal static void Send(SmtpServer server, SmtpMail mail, System.Net.Mail.MailMessage message)
        {
            byte[] data = Render(message);
            using (var tcp = new TcpClient(server.Server, server.Port))
            {
                Stream stream = tcp.GetStream();
                if (server.Port == 465) stream = StartTls(stream, server.Server);
                var reader = new StreamReader(stream, Encoding.ASCII);
                Reply(reader, 220);
                string features = Command(stream, reader, "EHLO " + Dns.GetHostName(), 250);
                if (server.Port != 465)
                {
                    Command(stream, reader, "STARTTLS", 220);
                    stream = StartTls(stream, server.Server);
                    reader = new StreamReader(stream, Encoding.ASCII);
                    features = Command(stream, reader, "EHLO " + Dns.GetHostName(), 250);
                }
                if (!string.IsNullOrEmpty(server.User))
                {
                    string user = server.User, password = server.Password ?? "";
                    // Only AUTH PLAIN is used, or AUTH LOGIN when the EHLO reply does not list
                    // PLAIN, whatever else the server offers. EASendMail can also log on with
                    // other mechanisms, such as CRAM-MD5 or NTLM.
                    if (features.ToUpperInvariant().Contains("PLAIN"))
                    {
                        Command(stream, reader, "AUTH PLAIN " + Base64("\0" + user + "\0" + password), 235);
                    }
                    else
                    {
                        Command(stream, reader, "AUTH LOGIN", 334);
                        Command(stream, reader, Base64(user), 334);
                        Command(stream, reader, Base64(password), 235);
                    }
                }
                Command(stream, reader, "MAIL FROM:<" + mail.From.Address.Address + ">", 250);
                foreach (MailAddress recipient in mail.Recipients())
                {
                    Command(stream, reader, "RCPT TO:<" + recipient.Address.Address + ">", 250, 251);
                }
                Command(stream, reader, "DATA", 354);
                byte[] stuffed = DotStuff(data);
                stream.Write(stuffed, 0, stuffed.Length);
                Command(stream, reader, ".", 250);
                Command(stream, reader, "QUIT", 221);
            }
        }

        private static Stream StartTls(Stream stream, string host)
        {
            var ssl = new SslStream(stream, false, ValidateCertificate);
            ssl.AuthenticateAsClient(host, null, SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12, false);
            return ssl;
        }

        private static bool ValidateCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate,
            System.Security.Cryptography.X509Certificates.X509Chain chain, SslPolicyErrors errors)
        {
            RemoteCertificateValidationCallback callback = ServicePointManager.ServerCertificateValidationCallback;
            return callback != null ? callback(sender, certificate, chain, errors) : errors == SslPolicyErrors.None;
        }

        /// <summary>The message as System.Net.Mail writes it, without the envelope lines some writers put first.</summary>
        private static byte[] Render(System.Net.Mail.MailMessage message)
        {
            string folder = Path.Combine(Path.GetTempPath(), "smtp-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                using (var writer = new System.Net.Mail.SmtpClient())
                {
                    writer.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory;
                    writer.PickupDirectoryLocation = folder;
                    writer.Send(message);
                }
                string text = File.ReadAllText(Directory.GetFiles(folder)[0], Encoding.ASCII);
                while (text.StartsWith("X-Sender: ") || text.StartsWith("X-Receiver: "))
                {
                    text = text.Substring(text.IndexOf("\r\n", StringComparison.Ordinal) + 2);
                }
                if (!text.EndsWith("\r\n")) text += "\r\n";
                return Encoding.ASCII.GetBytes(text);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private static byte[] DotStuff(byte[] data)
        {
            var output = new MemoryStream(data.Length + 64);
            bool lineStart = true;
            for (int i = 0; i < data.Length; i++)
            {
                if (lineStart && data[i] == (byte)'.') output.WriteByte((byte)'.');
                output.WriteByte(data[i]);
                lineStart = data[i] == (byte)'\n';
            }
            return output.ToArray();
        }

        private static string Command(Stream stream, StreamReader reader, string line, params int[] expected)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(line + "\r\n");
            stream.Write(bytes, 0, bytes.Length);
            stream.Flush();
            return Reply(reader, expected);
        }

        /// <summary>Reads one (possibly multi-line) reply and throws unless its code is expected.</summary>
        private static string Reply(StreamReader reader, params int[] expected)
        {
            var text = new StringBuilder();
            string line;
            do
            {
                line = reader.ReadLine();
                if (line == null || line.Length < 3) throw new IOException("The SMTP server closed the connection");
                text.AppendLine(line);
            }
            while (line.Length > 3 && line[3] == '-');
            int code;
            if (!int.TryParse(line.Substring(0, 3), out code) || Array.IndexOf(expected, code) < 0)
            {
                throw new System.Net.Mail.SmtpException(text.ToString().Trim());
            }
            return text.ToString();
        }

        private static string Base64(string text)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
        }
    }
}
