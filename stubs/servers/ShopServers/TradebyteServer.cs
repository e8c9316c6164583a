// Stand-in for the Tradebyte REST interface (HTTP Basic, 127.0.0.1): the product catalogue (TBCAT) and stock (TBSTOCK) downloads 019's Tradebyte import makes.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using CarrierServers;
using Newtonsoft.Json.Linq;

namespace ShopServers
{
    /// <summary>
    /// Keeps the products (each a TBCAT PRODUCT element with its change time) and the stock per
    /// article number of one account and supplier; GET /{account}/suppliers/{supplier}/products/
    /// gives the catalogue, GET /{account}/stock/?supplier= the stock, both only what changed
    /// after "delta" (Unix seconds) when it is given, stamped with the time of the answer.
    /// </summary>
    public class TradebyteServer : IDisposable
    {
        readonly HttpServer m_server;
        readonly object m_lock = new object();
        string m_user = "", m_password = "", m_account = "", m_supplier = "", m_channel = "";
        readonly List<KeyValuePair<long, XElement>> m_products = new List<KeyValuePair<long, XElement>>();
        readonly List<JObject> m_stock = new List<JObject>();

        public int Port => m_server.Port;
        public string Url => "http://127.0.0.1:" + Port;

        public TradebyteServer(int port = 0)
        {
            m_server = new HttpServer(port, null, Route);
        }

        public void Dispose() { m_server.Dispose(); }

        /// <summary>Seed: "user", "password", "account", "supplier", "channel", "products" [{changed, xml}]
        /// and "stock" [{changed, a_nr, stock}].</summary>
        public void Load(JObject seed)
        {
            lock (m_lock)
            {
                m_user = (string)seed["user"] ?? m_user;
                m_password = (string)seed["password"] ?? m_password;
                m_account = (string)seed["account"] ?? m_account;
                m_supplier = (string)seed["supplier"] ?? m_supplier;
                m_channel = (string)seed["channel"] ?? m_channel;
                foreach (JObject p in (seed["products"] as JArray ?? new JArray()).OfType<JObject>())
                    m_products.Add(new KeyValuePair<long, XElement>((long)p["changed"], XElement.Parse((string)p["xml"])));
                foreach (JObject s in (seed["stock"] as JArray ?? new JArray()).OfType<JObject>())
                    m_stock.Add(s);
            }
        }

        static Dictionary<string, string> Query(string path)
        {
            var q = new Dictionary<string, string>();
            int i = path.IndexOf('?');
            if (i >= 0)
                foreach (string part in path.Substring(i + 1).Split('&'))
                {
                    string[] kv = part.Split(new[] { '=' }, 2);
                    q[Uri.UnescapeDataString(kv[0])] = kv.Length > 1 ? Uri.UnescapeDataString(kv[1]) : "";
                }
            return q;
        }

        HttpResponse Route(HttpRequest req)
        {
            string auth = req.Header("Authorization");
            string expected = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(m_user + ":" + m_password));
            if (auth != expected)
            {
                var r = HttpResponse.Text(401, "text/plain", "Unauthorized");
                r.Headers["WWW-Authenticate"] = "Basic realm=\"tradebyte\"";
                return r;
            }
            string[] path = req.Path.Split('?')[0].Trim('/').Split('/');
            var q = Query(req.Path);
            string d;
            long delta = q.TryGetValue("delta", out d) ? long.Parse(d) : 0;
            long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
            if (req.Method != "GET" || path[0] != m_account)
                return HttpResponse.Text(404, "text/plain", "not found");
            lock (m_lock)
            {
                if (path.Length == 4 && path[1] == "suppliers" && path[3] == "products" && path[2] == m_supplier && Get(q, "channel") == m_channel)
                {
                    var doc = new XElement("TBCATALOG", new XAttribute("creation", now),
                        new XElement("PRODUCTDATA", new XAttribute("type", delta > 0 ? "delta" : "full"),
                            m_products.Where(p => p.Key > delta).Select(p => new XElement(p.Value))));
                    return HttpResponse.Text(200, "application/xml; charset=utf-8", doc.ToString());
                }
                if (path.Length == 2 && path[1] == "stock" && Get(q, "supplier") == m_supplier && Get(q, "channel") == m_channel)
                {
                    var doc = new XElement("TBSTOCK", new XAttribute("changedate", now),
                        m_stock.Where(s => (long)s["changed"] > delta).Select(s => new XElement("ARTICLE",
                            new XElement("A_NR", (string)s["a_nr"]), new XElement("A_STOCK", (int)s["stock"]))));
                    return HttpResponse.Text(200, "application/xml; charset=utf-8", doc.ToString());
                }
            }
            return HttpResponse.Text(404, "text/plain", "not found");
        }

        static string Get(Dictionary<string, string> q, string key) { string v; return q.TryGetValue(key, out v) ? v : ""; }
    }
}
