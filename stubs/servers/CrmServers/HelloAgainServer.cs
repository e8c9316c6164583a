// Stands in for the hello again external API (users and shops) that 012's HelloAgain.CHelloAgain calls.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace CrmServers
{
    /// <summary>
    /// GET external/api/v1/users/ by customerrelationship__customer_id, or by last_updated__gt
    /// (with limit: pages {count, next, previous, results} walked by offset), and GET
    /// external/api/v1/shops/, with the key in the helloagain-api-key header.
    /// </summary>
    public class HelloAgainServer : CrmServer
    {
        private readonly List<JObject> m_Users = new List<JObject>();
        private readonly List<JObject> m_Shops = new List<JObject>();
        private string m_ApiKey = "";

        public HelloAgainServer(int port) : base(port) { }

        /// <summary>
        /// Takes {"apiKey": "...", "users": [{id, customer_id, last_updated (ISO UTC), email, ...,
        /// address: {...}}], "shops": [{id, name, identifier, address}]}.
        /// </summary>
        public override void Load(JObject data)
        {
            lock (m_Lock) {
                m_ApiKey = (string)data["apiKey"] ?? m_ApiKey;
                m_Users.AddRange((data["users"] ?? new JArray()).Cast<JObject>());
                m_Shops.AddRange((data["shops"] ?? new JArray()).Cast<JObject>());
            }
        }

        protected override JToken Answer(Received request, out int status)
        {
            status = 200;
            if (request.Headers["helloagain-api-key"] != m_ApiKey)
                throw new ApiError(401, new JObject { ["detail"] = "Invalid API key." });
            string route = request.Method + " " + request.Path.TrimEnd('/');
            if (route == "GET external/api/v1/shops")
                return new JArray(m_Shops);
            if (route != "GET external/api/v1/users")
                throw new ApiError(404, new JObject { ["detail"] = "Not found." });

            string customer = request.Query["customerrelationship__customer_id"];
            if (customer != null)
                return new JArray(m_Users.Where(u => (string)u["customer_id"] == customer));
            if (request.Query["last_updated__gt"] == null)
                return new JArray(m_Users);
            DateTime since = Zeit(request.Query["last_updated__gt"]);
            var changed = m_Users.Where(u => Zeit((string)u["last_updated"]) > since).OrderBy(u => Zeit((string)u["last_updated"])).ToList();
            if (request.Query["limit"] == null)
                return new JArray(changed);
            int limit = int.Parse(request.Query["limit"]);
            int offset = int.Parse(request.Query["offset"] ?? "0");
            Func<int, JToken> page = o => o < 0 || o >= changed.Count ? null : (JToken)(BaseUrl + "external/api/v1/users/?limit=" + limit + "&offset=" + o
                + "&last_updated__gt=" + Uri.EscapeDataString(request.Query["last_updated__gt"]));
            return new JObject {
                ["count"] = changed.Count,
                ["next"] = page(offset + limit),
                ["previous"] = offset == 0 ? null : page(Math.Max(0, offset - limit)),
                ["results"] = new JArray(changed.Skip(offset).Take(limit)) };
        }
    }
}
