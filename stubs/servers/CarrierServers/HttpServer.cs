// Stand-in for the carriers' web servers: a small HTTP/1.1 server (optionally over TLS) on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;

namespace CarrierServers
{
    public class HttpRequest
    {
        public string Method, Path, Body = "";
        public Dictionary<string, string> Headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public string Header(string name) { string v; return Headers.TryGetValue(name, out v) ? v : null; }
    }

    public class HttpResponse
    {
        public int Status = 200;
        public string ContentType = "text/xml; charset=utf-8";
        public byte[] Body = new byte[0];
        public Dictionary<string, string> Headers = new Dictionary<string, string>();
        public static HttpResponse Text(int status, string contentType, string text) =>
            new HttpResponse { Status = status, ContentType = contentType, Body = Encoding.UTF8.GetBytes(text) };
    }

    /// <summary>Accepts connections on 127.0.0.1:port, one request per connection.</summary>
    public class HttpServer : IDisposable
    {
        readonly TcpListener m_listener;
        readonly X509Certificate2 m_cert;
        readonly Func<HttpRequest, HttpResponse> m_handler;
        volatile bool m_stop;

        public int Port { get; }

        public HttpServer(int port, X509Certificate2 cert, Func<HttpRequest, HttpResponse> handler)
        {
            m_cert = cert;
            m_handler = handler;
            m_listener = new TcpListener(IPAddress.Loopback, port);
            m_listener.Start();
            Port = ((IPEndPoint)m_listener.LocalEndpoint).Port;
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        void AcceptLoop()
        {
            while (!m_stop)
            {
                TcpClient client;
                try { client = m_listener.AcceptTcpClient(); } catch { return; }
                ThreadPool.QueueUserWorkItem(_ => Serve(client));
            }
        }

        void Serve(TcpClient client)
        {
            using (client)
            {
                try
                {
                    Stream s = client.GetStream();
                    if (m_cert != null)
                    {
                        var ssl = new SslStream(s, false);
                        ssl.AuthenticateAsServer(m_cert, false, System.Security.Authentication.SslProtocols.Tls12 | System.Security.Authentication.SslProtocols.Tls11 | System.Security.Authentication.SslProtocols.Tls, false);
                        s = ssl;
                    }
                    HttpRequest req = ReadRequest(s);
                    if (req == null) return;
                    HttpResponse resp;
                    try { resp = m_handler(req); }
                    catch (Exception ex) { resp = HttpResponse.Text(500, "text/plain", ex.ToString()); }
                    WriteResponse(s, resp);
                    s.Flush();
                }
                catch (Exception ex) { Console.Error.WriteLine("CarrierServers: " + ex.Message); }
            }
        }

        static string ReadLine(Stream s)
        {
            var sb = new StringBuilder();
            int b;
            while ((b = s.ReadByte()) >= 0)
            {
                if (b == '\n') break;
                if (b != '\r') sb.Append((char)b);
            }
            return b < 0 && sb.Length == 0 ? null : sb.ToString();
        }

        static byte[] ReadExact(Stream s, int len)
        {
            byte[] buf = new byte[len];
            int off = 0, n;
            while (off < len && (n = s.Read(buf, off, len - off)) > 0) off += n;
            return buf;
        }

        static HttpRequest ReadRequest(Stream s)
        {
            string first = ReadLine(s);
            if (string.IsNullOrEmpty(first)) return null;
            string[] parts = first.Split(' ');
            var req = new HttpRequest { Method = parts[0], Path = parts.Length > 1 ? parts[1] : "/" };
            string line;
            while (!string.IsNullOrEmpty(line = ReadLine(s)))
            {
                int i = line.IndexOf(':');
                if (i > 0) req.Headers[line.Substring(0, i).Trim()] = line.Substring(i + 1).Trim();
            }
            if (string.Equals(req.Header("Expect"), "100-continue", StringComparison.OrdinalIgnoreCase))
            {
                byte[] cont = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n");
                s.Write(cont, 0, cont.Length);
                s.Flush();
            }
            var body = new MemoryStream();
            if (req.Header("Content-Length") != null)
            {
                byte[] b = ReadExact(s, int.Parse(req.Header("Content-Length")));
                body.Write(b, 0, b.Length);
            }
            else if (string.Equals(req.Header("Transfer-Encoding"), "chunked", StringComparison.OrdinalIgnoreCase))
            {
                int len;
                while ((len = Convert.ToInt32(ReadLine(s).Split(';')[0].Trim(), 16)) > 0)
                {
                    byte[] b = ReadExact(s, len);
                    body.Write(b, 0, b.Length);
                    ReadLine(s);
                }
                // Only the line that ends the chunked body is read here; HTTP allows trailer
                // fields after the last chunk, and they are not parsed.
                ReadLine(s);
            }
            req.Body = Encoding.UTF8.GetString(body.ToArray());
            return req;
        }

        static void WriteResponse(Stream s, HttpResponse r)
        {
            var sb = new StringBuilder();
            // The reason phrase is the HttpStatusCode name, so 404 is sent as "NotFound" rather
            // than the standard "Not Found", and a code the enum lacks, such as 299, is sent as
            // its number.
            sb.Append("HTTP/1.1 ").Append(r.Status).Append(' ').Append(((HttpStatusCode)r.Status).ToString()).Append("\r\n");
            sb.Append("Content-Type: ").Append(r.ContentType).Append("\r\n");
            sb.Append("Content-Length: ").Append(r.Body.Length).Append("\r\n");
            foreach (var h in r.Headers) sb.Append(h.Key).Append(": ").Append(h.Value).Append("\r\n");
            // Each connection serves one request and then closes, whereas HTTP/1.1 servers keep a
            // connection open by default unless a side asks to close it.
            sb.Append("Connection: close\r\n\r\n");
            byte[] head = Encoding.ASCII.GetBytes(sb.ToString());
            s.Write(head, 0, head.Length);
            s.Write(r.Body, 0, r.Body.Length);
        }

        public void Dispose()
        {
            m_stop = true;
            m_listener.Stop();
        }
    }
}
