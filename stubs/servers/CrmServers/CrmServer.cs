// Stands in for the CRM/loyalty web services 012 calls: the HTTP base of the three stand-ins on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace CrmServers
{
    /// <summary>One request as the server received it.</summary>
    public class Received
    {
        public string Method, Path, ContentType;
        public NameValueCollection Query, Headers;
        public byte[] Body;
        public string Text => Encoding.UTF8.GetString(Body);
    }

    /// <summary>An answer other than 200: the status and the service's error body.</summary>
    public class ApiError : Exception
    {
        public readonly int Code;
        public readonly JToken Answer;
        public ApiError(int code, JToken answer) : base(answer.ToString()) { Code = code; Answer = answer; }
    }

    /// <summary>
    /// Listens on http://127.0.0.1:port/, keeps every request it gets and answers JSON from
    /// Answer (null: 200 without body). HttpListener answers "Expect: 100-continue" itself.
    /// </summary>
    public abstract class CrmServer : IDisposable
    {
        private readonly HttpListener m_Listener = new HttpListener();
        public readonly List<Received> Requests = new List<Received>();
        public readonly string BaseUrl;
        protected readonly object m_Lock = new object();
        protected int m_NextId = 1;

        protected CrmServer(int port)
        {
            BaseUrl = "http://127.0.0.1:" + port + "/";
            m_Listener.Prefixes.Add(BaseUrl);
        }

        public void Start()
        {
            m_Listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            m_Listener.Close();
        }

        /// <summary>Takes the seed data of the service (see the subclass).</summary>
        public abstract void Load(JObject data);

        protected abstract JToken Answer(Received request, out int status);

        private void Serve()
        {
            while (m_Listener.IsListening) {
                HttpListenerContext ctx;
                try { ctx = m_Listener.GetContext(); } catch { return; }
                var request = new Received {
                    Method = ctx.Request.HttpMethod, Path = ctx.Request.Url.AbsolutePath.TrimStart('/'),
                    ContentType = ctx.Request.ContentType ?? "", Query = ctx.Request.QueryString, Headers = ctx.Request.Headers };
                using (var body = new MemoryStream()) {
                    if (ctx.Request.HasEntityBody) ctx.Request.InputStream.CopyTo(body);
                    request.Body = body.ToArray();
                }
                JToken json;
                int status;
                try {
                    lock (m_Lock) {
                        Requests.Add(request);
                        json = Answer(request, out status);
                    }
                } catch (ApiError ex) {
                    json = ex.Answer;
                    status = ex.Code;
                } catch (Exception ex) {
                    json = new JObject { ["message"] = ex.Message };
                    status = 400;
                }
                byte[] answer = json == null ? new byte[0] : Encoding.UTF8.GetBytes(json.ToString(Newtonsoft.Json.Formatting.None));
                try {
                    ctx.Response.StatusCode = status;
                    ctx.Response.ContentType = "application/json; charset=utf-8";
                    ctx.Response.ContentLength64 = answer.Length;
                    ctx.Response.OutputStream.Write(answer, 0, answer.Length);
                    ctx.Response.Close();
                } catch (HttpListenerException) { }
            }
        }

        /// <summary>The request body as JSON ("null" and an empty body give an empty object).</summary>
        protected static JObject Json(Received request)
        {
            string text = request.Text.Trim();
            return text == "" || text == "null" ? new JObject() : JObject.Parse(text);
        }

        protected static DateTime Zeit(string text)
        {
            return DateTime.Parse(text, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal | System.Globalization.DateTimeStyles.AssumeUniversal);
        }

        /// <summary>The parts of a multipart/form-data body: name -> (file name, bytes).</summary>
        protected static Dictionary<string, Tuple<string, byte[]>> Parts(Received request)
        {
            var parts = new Dictionary<string, Tuple<string, byte[]>>();
            int b = request.ContentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase);
            if (b < 0) return parts;
            byte[] boundary = Encoding.ASCII.GetBytes("--" + request.ContentType.Substring(b + 9).Trim('"', ' '));
            byte[] body = request.Body;
            int pos = Find(body, boundary, 0);
            while (pos >= 0) {
                int start = pos + boundary.Length + 2;
                int next = Find(body, boundary, start);
                if (next < 0) break;
                int headEnd = Find(body, Encoding.ASCII.GetBytes("\r\n\r\n"), start);
                string head = Encoding.UTF8.GetString(body, start, headEnd - start);
                string name = Attribute(head, "name"), file = Attribute(head, "filename");
                int from = headEnd + 4, length = next - 2 - from;
                // A field name sent more than once keeps only its last part here, unlike
                // multipart/form-data as RFC 7578 defines it, which allows several parts with the
                // same name, such as several files for one field.
                parts[name] = Tuple.Create(file, body.Skip(from).Take(length).ToArray());
                pos = next;
            }
            return parts;
        }

        private static string Attribute(string head, string name)
        {
            // A parameter is found only when written as "; name=" with exactly one space after the
            // semicolon, unlike the MIME header syntax multipart/form-data uses, which also allows
            // no space or other whitespace there.
            int i = head.IndexOf("; " + name + "=", StringComparison.OrdinalIgnoreCase);
            if (i < 0) return null;
            string rest = head.Substring(i + name.Length + 3);
            return rest.StartsWith("\"") ? rest.Substring(1, rest.IndexOf('"', 1) - 1) : rest.Split(';', '\r')[0];
        }

        private static int Find(byte[] data, byte[] what, int from)
        {
            for (int i = from; i <= data.Length - what.Length; i++) {
                int j = 0;
                while (j < what.Length && data[i + j] == what[j]) j++;
                if (j == what.Length) return i;
            }
            return -1;
        }
    }
}
