// Stand-in for the SPoCC / ECC 2.0 global-stock REST interface (HTTP Basic, 127.0.0.1): the master data, article, price, stock and channel calls 019's SPoCC export makes through 015.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using CarrierServers;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ShopServers
{
    /// <summary>
    /// Keeps, per retailer, what is posted to /globalStock[_test]/api/{storeData, supplierData,
    /// assistantData, productGroups, articleData, priceData, retailerStock/{yyyyMMdd}}/{retailer}
    /// (records with the same id replace each other), answers GET with it in the service's read
    /// form, deletes on DELETE and lists the seeded channels; a user or password it does not know
    /// gets 401 {"message": "Unauthorized"}.
    /// </summary>
    public class SPoCCServer : IDisposable
    {
        readonly HttpServer m_server;
        readonly object m_lock = new object();
        readonly Dictionary<string, string> m_users = new Dictionary<string, string>();
        readonly JArray m_channels = new JArray();
        // retailer -> resource -> id -> record
        readonly Dictionary<string, Dictionary<string, Dictionary<string, JToken>>> m_data = new Dictionary<string, Dictionary<string, Dictionary<string, JToken>>>();

        /// <summary>Every request as "METHOD path".</summary>
        public readonly List<string> Requests = new List<string>();

        public int Port => m_server.Port;
        public string Url => "http://127.0.0.1:" + Port + "/";

        public SPoCCServer(int port = 0)
        {
            m_server = new HttpServer(port, null, Route);
        }

        public void Dispose() { m_server.Dispose(); }

        /// <summary>Seed: "users" {user: password} and "channels" [{id, name}].</summary>
        public void Load(JObject seed)
        {
            lock (m_lock)
            {
                foreach (JProperty p in (seed["users"] as JObject ?? new JObject()).Properties()) m_users[p.Name] = (string)p.Value;
                foreach (JToken c in seed["channels"] as JArray ?? new JArray()) m_channels.Add(c);
            }
        }

        /// <summary>The records of a resource a retailer posted (null when none).</summary>
        public List<JToken> Daten(string strRetailer, string strResource)
        {
            lock (m_lock)
            {
                Dictionary<string, Dictionary<string, JToken>> r;
                Dictionary<string, JToken> d;
                return m_data.TryGetValue(strRetailer, out r) && r.TryGetValue(strResource.ToLowerInvariant(), out d) ? d.Values.ToList() : null;
            }
        }

        static readonly Dictionary<string, string> s_IdFeld = new Dictionary<string, string>
        {
            { "storedata", "storeId" }, { "supplierdata", "customerSupplierId" }, { "assistantdata", "assistantId" },
            { "productgroups", "productGroup" }, { "articledata", "articleId" },
        };

        static HttpResponse Json(int status, JToken body) => HttpResponse.Text(status, "application/json; charset=utf-8", body.ToString(Formatting.None));

        bool Erlaubt(HttpRequest req)
        {
            string auth = req.Header("Authorization");
            if (auth == null || !auth.StartsWith("Basic "))
                return false;
            string[] up = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6))).Split(new[] { ':' }, 2);
            string pw;
            return up.Length == 2 && m_users.TryGetValue(up[0], out pw) && pw == up[1];
        }

        HttpResponse Route(HttpRequest req)
        {
            string[] path = req.Path.Split('?')[0].Trim('/').Split('/');
            lock (m_lock)
            {
                Requests.Add(req.Method + " /" + string.Join("/", path));
                if (!Erlaubt(req))
                    return Json(401, new JObject(new JProperty("message", "Unauthorized")));
                if (path.Length < 3 || !path[0].StartsWith("globalStock") || path[1] != "api")
                    return Json(404, new JObject(new JProperty("message", "Not found")));
                string res = path[2].ToLowerInvariant();
                if (res == "channels" && req.Method == "GET")
                    return Json(200, m_channels);
                if (res == "retailerstock" && path.Length == 5 && req.Method == "POST")
                    return Speichere(path[4], res + "/" + path[3], JToken.Parse(req.Body));
                if (res == "retailerstock" && req.Method == "DELETE" && path.Length >= 4)
                    return Loesche(path[3], res, null);
                if (path.Length < 4)
                    return Json(404, new JObject(new JProperty("message", "Not found")));
                string retailer = path[3];
                switch (req.Method)
                {
                    case "POST": return Speichere(retailer, res, JToken.Parse(req.Body));
                    case "GET": return Lies(retailer, res, path.Length > 4 ? path[4] : null);
                    case "DELETE": return Loesche(retailer, res, path.Length > 4 && path[4] != "full" ? path[4] : null);
                }
                return Json(405, new JObject(new JProperty("message", "Method not allowed")));
            }
        }

        Dictionary<string, JToken> Ablage(string retailer, string res)
        {
            if (!m_data.ContainsKey(retailer)) m_data[retailer] = new Dictionary<string, Dictionary<string, JToken>>();
            if (!m_data[retailer].ContainsKey(res)) m_data[retailer][res] = new Dictionary<string, JToken>();
            return m_data[retailer][res];
        }

        HttpResponse Speichere(string retailer, string res, JToken body)
        {
            var ablage = Ablage(retailer, res);
            IEnumerable<JToken> records = body is JArray ? (IEnumerable<JToken>)body : res == "assistantdata" ? (body["assistants"] as JArray ?? new JArray()) : new[] { body };
            if (res == "assistantdata" && (bool?)body["reset"] == true)
                ablage.Clear();
            string idFeld;
            s_IdFeld.TryGetValue(res, out idFeld);
            foreach (JToken r in records)
                ablage[idFeld != null && r[idFeld] != null ? (string)r[idFeld] : ablage.Count.ToString()] = r;
            return Json(200, new JObject(new JProperty("message", records.Count() + " saved")));
        }

        HttpResponse Loesche(string retailer, string res, string id)
        {
            var ablage = Ablage(retailer, res);
            if (id == null) ablage.Clear();
            else if (!ablage.Remove(id)) return Json(404, new JObject(new JProperty("message", "Unknown id " + id)));
            return Json(200, new JObject(new JProperty("message", "deleted")));
        }

        HttpResponse Lies(string retailer, string res, string id)
        {
            var records = Ablage(retailer, res).Where(kv => id == null || kv.Key == id).Select(kv => kv.Value).ToList();
            int customer;
            int.TryParse(retailer, out customer);
            switch (res)
            {
                case "storedata":
                    return Json(200, new JObject(new JProperty("customer", customer), new JProperty("stores", new JArray(records.Select(s => new JObject(
                        new JProperty("storeId", s["storeId"]), new JProperty("storeNumber", (string)s["storeNumber"]), new JProperty("gln", s["storeGln"]),
                        new JProperty("name", s["storeName"]), new JProperty("shortname", s["storeShortText"]), new JProperty("street", s["storeStreet"]),
                        new JProperty("housenumber", s["storeHouseNo"]), new JProperty("postalcode", s["storePostalCode"]), new JProperty("city", s["storeCity"]),
                        new JProperty("country", s["storeCountry"]), new JProperty("currency", s["storeCurrency"]), new JProperty("phone", s["storePhone"]),
                        new JProperty("email", s["storeEMail"])))))));
                case "supplierdata":
                    return Json(200, new JArray(records.Select(s => new JObject(new JProperty("customerId", customer),
                        new JProperty("custSupplierId", s["customerSupplierId"]), new JProperty("custSupplierGln", s["customerSupplierGln"]),
                        new JProperty("custSupplierEccId", s["customerSupplierEccId"]), new JProperty("custSupplierShortName", s["customerSupplierShortName"]),
                        new JProperty("custSupplierCity", s["customerSupplierCity"]), new JProperty("custSupplierCountry", s["customerSupplierCountry"]),
                        new JProperty("custSupplierPostalCode", s["customerSupplierPostalCode"]), new JProperty("custSupplierHouseNo", s["customerSupplierHouseNo"]),
                        new JProperty("custSupplierStreet", s["customerSupplierStreet"])))));
                case "assistantdata":
                    return Json(200, new JArray(records.Select(a => { var o = (JObject)a.DeepClone(); o["customerId"] = customer; return o; })));
                default:
                    return Json(200, new JArray(records));
            }
        }
    }
}
