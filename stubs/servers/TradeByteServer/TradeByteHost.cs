// Stand-in for the TradeByte REST message interface that 011's mail order (TBMarket*) calls: on 127.0.0.1 only.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace TradeByteServer
{
    /// <summary>
    /// Keeps the messages of one account and channel. GET /{account}/messages/?channel={channel}
    /// answers the unprocessed ones as MESSAGE_LIST (an empty body when there is none), POST
    /// /{account}/messages/{id}/processed/?channel={channel} marks one processed. Requests need HTTP
    /// Basic with the user and password given; errors answer a tradebyte document with its state.
    /// </summary>
    public class TradeByteHost : IDisposable
    {
        class Nachricht { public string Id; public Dictionary<string, string> Felder; public bool Verarbeitet; }

        readonly HttpListener m_listener = new HttpListener();
        readonly List<Nachricht> m_nachrichten = new List<Nachricht>();
        readonly string m_strKonto, m_strKanal, m_strUser, m_strPwd;
        int m_iNaechsteId = 1;
        public readonly string BaseUrl;

        public TradeByteHost(int iPort, string strKonto, string strKanal, string strUser, string strPwd)
        {
            m_strKonto = strKonto; m_strKanal = strKanal; m_strUser = strUser; m_strPwd = strPwd;
            BaseUrl = "http://127.0.0.1:" + iPort + "/";
            m_listener.Prefixes.Add(BaseUrl);
            m_listener.Start();
            new Thread(Bedienen) { IsBackground = true }.Start();
        }

        public void Dispose() => m_listener.Close();

        /// <summary>Queues a message (fields as the MESSAGE element names them, MESSAGE_ID is given); returns its id.</summary>
        public string Melde(Dictionary<string, string> felder)
        {
            lock (m_nachrichten)
            {
                Nachricht n = new Nachricht { Id = (m_iNaechsteId++).ToString(), Felder = felder };
                m_nachrichten.Add(n);
                return n.Id;
            }
        }

        public bool IstVerarbeitet(string strId)
        {
            lock (m_nachrichten)
                return m_nachrichten.Any(n => n.Id == strId && n.Verarbeitet);
        }

        void Bedienen()
        {
            while (m_listener.IsListening)
            {
                HttpListenerContext c;
                try { c = m_listener.GetContext(); }
                catch (HttpListenerException) { return; }
                catch (ObjectDisposedException) { return; }
                try { Antworte(c); }
                catch (Exception e) { Sende(c, 500, Fehler(e.Message)); }
            }
        }

        void Antworte(HttpListenerContext c)
        {
            string auth = c.Request.Headers["Authorization"];
            string erwartet = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(m_strUser + ":" + m_strPwd));
            if (auth != erwartet)
            {
                c.Response.AddHeader("WWW-Authenticate", "Basic realm=\"tradebyte\"");
                Sende(c, 401, Fehler("authentication failed"));
                return;
            }
            string[] teile = c.Request.Url.AbsolutePath.Trim('/').Split('/');
            if (teile.Length < 2 || teile[0] != m_strKonto || teile[1] != "messages" || c.Request.QueryString["channel"] != m_strKanal)
            {
                Sende(c, 404, Fehler("unknown account, channel or resource"));
                return;
            }
            lock (m_nachrichten)
            {
                if (c.Request.HttpMethod == "GET" && teile.Length == 2)
                {
                    List<Nachricht> offen = m_nachrichten.Where(n => !n.Verarbeitet).ToList();
                    if (offen.Count == 0)
                    {
                        Sende(c, 200, "");
                        return;
                    }
                    XElement liste = new XElement("MESSAGE_LIST", offen.Select(n => new XElement("MESSAGE",
                        new XElement("MESSAGE_ID", n.Id), n.Felder.Select(f => new XElement(f.Key, f.Value)))));
                    Sende(c, 200, liste.ToString());
                    return;
                }
                if (c.Request.HttpMethod == "POST" && teile.Length == 4 && teile[3] == "processed")
                {
                    Nachricht n = m_nachrichten.FirstOrDefault(x => x.Id == teile[2]);
                    if (n == null)
                    {
                        Sende(c, 404, Fehler("unknown message " + teile[2]));
                        return;
                    }
                    n.Verarbeitet = true;
                    Sende(c, 200, "");
                    return;
                }
            }
            Sende(c, 405, Fehler("method not allowed"));
        }

        static string Fehler(string strState) => new XElement("tradebyte", new XElement("state", strState)).ToString();

        static void Sende(HttpListenerContext c, int iStatus, string strText)
        {
            byte[] b = Encoding.UTF8.GetBytes(strText);
            c.Response.StatusCode = iStatus;
            c.Response.ContentType = "application/xml; charset=utf-8";
            c.Response.ContentLength64 = b.Length;
            c.Response.OutputStream.Write(b, 0, b.Length);
            c.Response.Close();
        }
    }
}
