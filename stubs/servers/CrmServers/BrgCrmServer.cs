// Stands in for the BRG ("RALVEVAN") CRM app API (identity, customers, purchases, receipts, stores) that 012's BRGCRMApp.CBRGCRMApp calls.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace CrmServers
{
    /// <summary>
    /// Every call carries X-Tenant-ID; all but identity/Login also "Authorization: Bearer" with a
    /// token this server gave and has not logged out. Keeps the customers, the purchases and
    /// receipt files it is sent, and the stores.
    /// </summary>
    public class BrgCrmServer : CrmServer
    {
        private readonly List<JObject> m_Customers = new List<JObject>();
        private readonly List<JObject> m_Stores = new List<JObject>();
        public readonly List<JObject> Purchases = new List<JObject>();
        /// <summary>The uploaded receipt files by the purchase's external identifier.</summary>
        public readonly Dictionary<string, Tuple<string, byte[]>> Receipts = new Dictionary<string, Tuple<string, byte[]>>();
        private readonly Dictionary<string, string> m_Tokens = new Dictionary<string, string>();   // token -> refresh token
        private string m_Tenant = "", m_Username = "", m_Password = "";

        public BrgCrmServer(int port) : base(port) { }

        /// <summary>
        /// Takes {"tenant": "...", "username": "...", "password": "...", "customers": [{userId,
        /// qrData, lastUpdatedAt (ISO UTC), ...}], "stores": [{id, externalIdentifier, active, ...}]}.
        /// </summary>
        public override void Load(JObject data)
        {
            lock (m_Lock) {
                m_Tenant = (string)data["tenant"] ?? m_Tenant;
                m_Username = (string)data["username"] ?? m_Username;
                m_Password = (string)data["password"] ?? m_Password;
                m_Customers.AddRange((data["customers"] ?? new JArray()).Cast<JObject>());
                m_Stores.AddRange((data["stores"] ?? new JArray()).Cast<JObject>());
            }
        }

        private static ApiError Fehler(int code, string title)
        {
            return new ApiError(code, new JObject { ["status"] = code, ["title"] = title });
        }

        protected override JToken Answer(Received request, out int status)
        {
            status = 200;
            if (request.Headers["X-Tenant-ID"] != m_Tenant)
                throw Fehler(401, "Unknown tenant");
            string route = request.Method + " " + request.Path;
            if (route == "POST identity/Login") {
                JObject login = Json(request);
                if ((string)login["username"] != m_Username || (string)login["password"] != m_Password)
                    throw Fehler(401, "Invalid username or password");
                return Token();
            }
            string auth = request.Headers["Authorization"] ?? "";
            string token = auth.StartsWith("Bearer ") ? auth.Substring(7) : "";
            if (!m_Tokens.ContainsKey(token))
                throw Fehler(401, "Unauthorized");
            JObject body = route.StartsWith("PUT crm/PurchaseReceipt") ? null : Json(request);
            var query = request.Query;
            switch (route) {
                case "POST identity/Refresh":
                    if ((string)body["token"] != token || m_Tokens[token] != (string)body["refreshToken"])
                        throw Fehler(401, "Invalid refresh token");
                    m_Tokens.Remove(token);
                    return Token();
                case "POST identity/Logout":
                    m_Tokens.Remove(token);
                    return null;
                case "GET crm/Customer/GetByUserId":
                    return Kunde(c => (string)c["userId"] == query["userId"]);
                case "GET crm/Customer/GetByQRCode":
                    return Kunde(c => (string)c["qrData"] == query["qrData"]);
                case "GET crm/Customer": {
                    DateTime since = Zeit(query["updatedSince"]);
                    return new JArray(m_Customers.Where(c => Zeit((string)c["lastUpdatedAt"]) > since));
                }
                case "PUT crm/Customer/LinkExternalCustomerProfile": {
                    JObject customer = Kunde(c => (string)c["userId"] == query["cloudUserid"]);
                    customer["externalIdentifier"] = query["externalIdentifier"];
                    customer["customerNumber"] = query["externalCustomerNumber"];
                    customer["lastUpdatedAt"] = DateTime.UtcNow.ToString("o");
                    return null;
                }
                case "POST crm/Purchase":
                    if (string.IsNullOrEmpty((string)body["receiptNumber"]))
                        throw Fehler(400, "receiptNumber is required");
                    body["id"] = m_NextId++;
                    Purchases.Add(body);
                    status = 201;
                    return body;
                case "PUT crm/PurchaseReceipt/UploadByExternalIdentifier": {
                    string external = query["externalIdentifier"];
                    if (!Purchases.Any(p => (string)p["externalIdentifier"] == external))
                        throw Fehler(404, "No purchase " + external);
                    Tuple<string, byte[]> file;
                    if (!Parts(request).TryGetValue("file", out file) || file.Item1 == null)
                        throw Fehler(400, "file is required");
                    Receipts[external] = file;
                    return null;
                }
                case "GET crm/Store":
                    return new JArray(m_Stores.Where(s => query["onlyActive"] != "true" || (bool?)s["active"] == true));
                case "GET crm/Store/GetWithDetailsByExternalIdentifier":
                    return Filiale((string)query["externalIdentifier"]);
                case "POST crm/Store":
                    if (m_Stores.Any(s => (string)s["externalIdentifier"] == (string)body["externalIdentifier"]))
                        throw Fehler(409, "Store " + body["externalIdentifier"] + " exists");
                    body["id"] = m_NextId++;
                    m_Stores.Add(body);
                    status = 201;
                    return body;
                case "PUT crm/Store": {
                    JObject store = Filiale((string)body["externalIdentifier"]);
                    foreach (JProperty field in body.Properties().Where(f => f.Name != "id"))
                        store[field.Name] = field.Value;
                    return store;
                }
                default:
                    throw Fehler(404, "No operation " + route);
            }
        }

        private JObject Token()
        {
            string token = Guid.NewGuid().ToString("N"), refresh = Guid.NewGuid().ToString("N");
            m_Tokens[token] = refresh;
            // The expiration is announced but never checked in this stub: a token stays valid
            // until it is refreshed or logged out.
            return new JObject { ["token"] = token, ["expiration"] = DateTime.UtcNow.AddDays(1).ToString("o"), ["refreshToken"] = refresh };
        }

        private JObject Kunde(Func<JObject, bool> match)
        {
            JObject customer = m_Customers.FirstOrDefault(match);
            if (customer == null)
                throw Fehler(404, "Customer not found");
            return customer;
        }

        private JObject Filiale(string externalIdentifier)
        {
            JObject store = m_Stores.FirstOrDefault(s => (string)s["externalIdentifier"] == externalIdentifier);
            if (store == null)
                throw Fehler(404, "Store " + externalIdentifier + " not found");
            return store;
        }
    }
}
