// Stand-in for a mail server as 011's HISMail sends to it: SMTP on 127.0.0.1 with STARTTLS, AUTH PLAIN/LOGIN, keeping the mails it takes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;

namespace MailServer
{
    /// <summary>A mail as the server took it: the envelope and the message text.</summary>
    public class Mail
    {
        public string From;
        public List<string> To = new List<string>();
        public string Data;
        public string User;

        /// <summary>The value of a header line of the message (unfolded), or null.</summary>
        public string Header(string name)
        {
            string head = Data.Split(new[] { "\r\n\r\n" }, 2, StringSplitOptions.None)[0].Replace("\r\n ", " ").Replace("\r\n\t", " ");
            foreach (string line in head.Split(new[] { "\r\n" }, StringSplitOptions.None))
                if (line.StartsWith(name + ":", StringComparison.OrdinalIgnoreCase))
                    return line.Substring(name.Length + 1).Trim();
            return null;
        }
    }

    /// <summary>
    /// Takes mails on 127.0.0.1:port. With a certificate it offers STARTTLS; with a user it
    /// offers AUTH and takes mail only after that user logged on with the password.
    /// </summary>
    public class SmtpServer : IDisposable
    {
        private readonly TcpListener m_Listener;
        private readonly X509Certificate2 m_Cert;
        private readonly string m_User, m_Password;
        private readonly List<Mail> m_Mails = new List<Mail>();
        private volatile bool m_Stop;

        public int Port { get; }
        public event Action<Mail> Received = delegate { };

        public SmtpServer(int port, X509Certificate2 cert, string user = null, string password = null)
        {
            m_Cert = cert;
            m_User = user;
            m_Password = password;
            m_Listener = new TcpListener(IPAddress.Loopback, port);
            m_Listener.Start();
            Port = ((IPEndPoint)m_Listener.LocalEndpoint).Port;
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Count { get { lock (m_Mails) return m_Mails.Count; } }

        /// <summary>The mails taken so far.</summary>
        public List<Mail> Mails { get { lock (m_Mails) return new List<Mail>(m_Mails); } }

        private void Accept()
        {
            while (!m_Stop)
            {
                TcpClient client;
                try { client = m_Listener.AcceptTcpClient(); } catch { return; }
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            {
                try { Dialog(client.GetStream()); }
                catch (Exception ex) { Console.Error.WriteLine("MailServer: " + ex.Message); }
            }
        }

        private static string Line(Stream s)
        {
            var sb = new StringBuilder();
            int b;
            while ((b = s.ReadByte()) >= 0 && b != '\n')
                if (b != '\r') sb.Append((char)b);
            return b < 0 && sb.Length == 0 ? null : sb.ToString();
        }

        private static void Send(Stream s, string text)
        {
            byte[] b = Encoding.ASCII.GetBytes(text + "\r\n");
            s.Write(b, 0, b.Length);
            s.Flush();
        }

        private static string Decode(string b64)
        {
            try { return Encoding.UTF8.GetString(Convert.FromBase64String(b64)); }
            catch (FormatException) { return null; }
        }

        private void Dialog(Stream s)
        {
            bool tls = false, greeted = false;
            string user = null;
            Mail mail = null;
            Send(s, "220 127.0.0.1 ESMTP stand-in");
            string line;
            while ((line = Line(s)) != null)
            {
                string verb = line.Split(' ')[0].ToUpperInvariant();
                string arg = line.Length > verb.Length ? line.Substring(verb.Length + 1).Trim() : "";
                switch (verb)
                {
                    case "HELO":
                        greeted = true;
                        Send(s, "250 127.0.0.1");
                        break;
                    // Unlike RFC 5321, where EHLO or HELO in the middle of a session resets the
                    // mail transaction as RSET does, this stub keeps a mail already begun with
                    // MAIL, together with its recipients.
                    case "EHLO":
                        greeted = true;
                        Send(s, "250-127.0.0.1");
                        if (m_Cert != null && !tls) Send(s, "250-STARTTLS");
                        if (m_User != null) Send(s, "250-AUTH PLAIN LOGIN");
                        Send(s, "250 8BITMIME");
                        break;
                    case "STARTTLS":
                        if (m_Cert == null || tls) { Send(s, "502 STARTTLS not offered"); break; }
                        Send(s, "220 Go ahead");
                        var ssl = new SslStream(s, false);
                        ssl.AuthenticateAsServer(m_Cert, false, SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12, false);
                        s = ssl;
                        tls = true;
                        greeted = false;
                        user = null;
                        mail = null;
                        break;
                    // Unlike RFC 4954, this stub accepts AUTH again after a successful one, where
                    // the RFC answers 503. The RFC also lets the client cancel a 334 challenge
                    // with "*" and get 501. Here "*" is no Base64, so it decodes to null and gets
                    // 535 Authentication failed.
                    case "AUTH":
                        if (m_User == null || !greeted) { Send(s, "503 AUTH not offered"); break; }
                        string[] a = arg.Split(' ');
                        string name = null, password = null;
                        if (a[0].ToUpperInvariant() == "PLAIN")
                        {
                            string answer = a.Length > 1 ? a[1] : null;
                            if (answer == null) { Send(s, "334 "); answer = Line(s); }
                            string[] parts = (Decode(answer ?? "") ?? "").Split('\0');
                            if (parts.Length == 3) { name = parts[1]; password = parts[2]; }
                        }
                        else if (a[0].ToUpperInvariant() == "LOGIN")
                        {
                            if (a.Length > 1) name = Decode(a[1]);
                            else { Send(s, "334 VXNlcm5hbWU6"); name = Decode(Line(s) ?? ""); }
                            Send(s, "334 UGFzc3dvcmQ6");
                            password = Decode(Line(s) ?? "");
                        }
                        else { Send(s, "504 mechanism not supported"); break; }
                        if (name == m_User && password == m_Password) { user = name; Send(s, "235 Authentication successful"); }
                        else Send(s, "535 Authentication failed");
                        break;
                    case "MAIL":
                        if (!greeted) { Send(s, "503 EHLO first"); break; }
                        if (m_User != null && user == null) { Send(s, "530 Authentication required"); break; }
                        if (!arg.ToUpperInvariant().StartsWith("FROM:")) { Send(s, "501 MAIL FROM:<address>"); break; }
                        mail = new Mail { From = Address(arg.Substring(5)), User = user };
                        Send(s, "250 OK");
                        break;
                    case "RCPT":
                        if (mail == null) { Send(s, "503 MAIL first"); break; }
                        if (!arg.ToUpperInvariant().StartsWith("TO:") || Address(arg.Substring(3)) == "") { Send(s, "501 RCPT TO:<address>"); break; }
                        mail.To.Add(Address(arg.Substring(3)));
                        Send(s, "250 OK");
                        break;
                    case "DATA":
                        if (mail == null || mail.To.Count == 0) { Send(s, "503 RCPT first"); break; }
                        Send(s, "354 End data with <CR><LF>.<CR><LF>");
                        var data = new StringBuilder();
                        string d;
                        while ((d = Line(s)) != null && d != ".")
                            data.Append(d.StartsWith(".") ? d.Substring(1) : d).Append("\r\n");
                        mail.Data = data.ToString();
                        lock (m_Mails) m_Mails.Add(mail);
                        Received(mail);
                        Send(s, "250 OK queued as " + Count);
                        mail = null;
                        break;
                    case "RSET":
                        mail = null;
                        Send(s, "250 OK");
                        break;
                    case "NOOP":
                        Send(s, "250 OK");
                        break;
                    case "QUIT":
                        Send(s, "221 Bye");
                        return;
                    // VRFY, which RFC 5321 lists in the minimum every server must implement, ends
                    // up here and gets 500 from this stub instead of an answer such as 252.
                    default:
                        Send(s, "500 Command not recognized");
                        break;
                }
            }
        }

        /// <summary>The address of "&lt;a@b&gt; SIZE=..." or "a@b".</summary>
        private static string Address(string text)
        {
            text = text.Trim();
            int lt = text.IndexOf('<'), gt = text.IndexOf('>');
            if (lt >= 0 && gt > lt) return text.Substring(lt + 1, gt - lt - 1).Trim();
            return text.Split(' ')[0];
        }

        public void Dispose()
        {
            m_Stop = true;
            m_Listener.Stop();
        }
    }
}
