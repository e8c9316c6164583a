// Stand-in for an SMTP server (the shops' mail servers, HISMail's): on 127.0.0.1 only, it takes every mail it is sent and keeps it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SmtpServer
{
    /// <summary>One mail as received: envelope, login and the message text (headers and body).</summary>
    public class Mail
    {
        public string From, User;
        public List<string> To = new List<string>();
        public string Data;
    }

    /// <summary>
    /// Speaks plain SMTP (EHLO/HELO, AUTH LOGIN and PLAIN with any login, MAIL, RCPT, DATA, RSET,
    /// NOOP, QUIT); each accepted mail is kept in Mails and, with a folder, written there as .eml.
    /// </summary>
    public class SmtpHost : IDisposable
    {
        readonly TcpListener m_listener;
        readonly string m_strOrdner;
        public readonly List<Mail> Mails = new List<Mail>();
        public int Port => ((IPEndPoint)m_listener.LocalEndpoint).Port;

        public SmtpHost(int iPort, string strOrdner = null)
        {
            m_strOrdner = strOrdner;
            m_listener = new TcpListener(IPAddress.Loopback, iPort);
            m_listener.Start();
            new Thread(Annehmen) { IsBackground = true }.Start();
        }

        public void Dispose() => m_listener.Stop();

        void Annehmen()
        {
            try
            {
                while (true)
                {
                    TcpClient c = m_listener.AcceptTcpClient();
                    new Thread(() => Sitzung(c)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        void Sitzung(TcpClient c)
        {
            using (c)
            using (NetworkStream ns = c.GetStream())
            using (StreamReader r = new StreamReader(ns, Encoding.ASCII))
            using (StreamWriter w = new StreamWriter(ns, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true })
            {
                w.WriteLine("220 localhost SMTP stand-in");
                Mail m = new Mail();
                string strUser = null;
                string z;
                while ((z = r.ReadLine()) != null)
                {
                    string cmd = z.Length >= 4 ? z.Substring(0, 4).ToUpperInvariant() : z.ToUpperInvariant();
                    if (cmd == "EHLO")
                    {
                        w.WriteLine("250-localhost");
                        w.WriteLine("250 AUTH LOGIN PLAIN");
                    }
                    else if (cmd == "HELO" || cmd == "NOOP")
                        w.WriteLine("250 OK");
                    else if (cmd == "AUTH")
                    {
                        string[] t = z.Split(' ');
                        if (t.Length > 1 && t[1].ToUpperInvariant() == "PLAIN")
                        {
                            string strB64 = t.Length > 2 ? t[2] : Frage(w, r, "334 ");
                            string[] teile = Encoding.UTF8.GetString(Convert.FromBase64String(strB64)).Split('\0');
                            strUser = teile.Length > 1 ? teile[1] : "";
                        }
                        else
                        {
                            strUser = Encoding.UTF8.GetString(Convert.FromBase64String(Frage(w, r, "334 VXNlcm5hbWU6")));
                            Frage(w, r, "334 UGFzc3dvcmQ6");
                        }
                        w.WriteLine("235 Authentication successful");
                    }
                    else if (cmd == "MAIL")
                    {
                        m = new Mail { From = Adresse(z), User = strUser };
                        w.WriteLine("250 OK");
                    }
                    else if (cmd == "RCPT")
                    {
                        m.To.Add(Adresse(z));
                        w.WriteLine("250 OK");
                    }
                    else if (cmd == "DATA")
                    {
                        if (m.From == null || m.To.Count == 0)
                        {
                            w.WriteLine("503 Bad sequence of commands");
                            continue;
                        }
                        w.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        StringBuilder sb = new StringBuilder();
                        while ((z = r.ReadLine()) != null && z != ".")
                            sb.Append(z.StartsWith("..") ? z.Substring(1) : z).Append("\r\n");
                        m.Data = sb.ToString();
                        lock (Mails)
                        {
                            Mails.Add(m);
                            if (m_strOrdner != null)
                                File.WriteAllText(Path.Combine(m_strOrdner, "mail" + Mails.Count + ".eml"), m.Data);
                        }
                        w.WriteLine("250 OK queued");
                        m = new Mail();
                    }
                    else if (cmd == "RSET")
                    {
                        m = new Mail();
                        w.WriteLine("250 OK");
                    }
                    else if (cmd == "QUIT")
                    {
                        w.WriteLine("221 Bye");
                        return;
                    }
                    else
                        w.WriteLine("502 Command not implemented");
                }
            }
        }

        static string Frage(StreamWriter w, StreamReader r, string strFrage)
        {
            w.WriteLine(strFrage);
            return (r.ReadLine() ?? "").Trim();
        }

        static string Adresse(string z)
        {
            int a = z.IndexOf('<'), b = z.IndexOf('>');
            return a >= 0 && b > a ? z.Substring(a + 1, b - a - 1) : z.Substring(z.IndexOf(':') + 1).Trim();
        }
    }
}
