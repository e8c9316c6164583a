// Stands in for the Point4More loyalty API (GetUsers, GetUserDetails) that 012's Point4More.CPoint4More calls.
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace CrmServers
{
    /// <summary>
    /// POST api/workstationId={id}/GetUsers and .../GetUserDetails with the key in "ak" and the
    /// JSON parameters in "p" of the query; answers carry successInfo or errorInfo and requestInfo.
    /// </summary>
    public class Point4MoreServer : CrmServer
    {
        private readonly List<JObject> m_Users = new List<JObject>();
        private string m_ApiKey = "";

        public Point4MoreServer(int port) : base(port) { }

        /// <summary>
        /// Takes {"apiKey": "...", "users": [{clientId, lastChangeDateTime (Unix seconds),
        /// userReferenceCode, userStatusCode, givenName, familyName, ..., userKeys: [{keyCode,
        /// keyType, active, primaryKeyCode}]}]}.
        /// </summary>
        public override void Load(JObject data)
        {
            lock (m_Lock) {
                m_ApiKey = (string)data["apiKey"] ?? m_ApiKey;
                m_Users.AddRange((data["users"] ?? new JArray()).Cast<JObject>());
            }
        }

        protected override JToken Answer(Received request, out int status)
        {
            status = 200;
            string[] path = request.Path.Split('/');
            if (request.Method != "POST" || path.Length != 3 || path[0] != "api" || !path[1].StartsWith("workstationId=") || path[1].Length == 14)
                throw new ApiError(404, new JObject { ["message"] = "No operation " + request.Method + " " + request.Path });
            if (request.Query["ak"] != m_ApiKey)
                throw new ApiError(401, new JObject { ["message"] = "Invalid API key" });
            JObject p = JObject.Parse(request.Query["p"]);
            var users = m_Users.Where(u => (int?)u["clientId"] == (int?)p["clientId"]);
            switch (path[2]) {
                case "GetUsers": {
                    long since = (long)p["lastChangeDateTime"];
                    var keys = users.Where(u => (long)u["lastChangeDateTime"] > since).SelectMany(u => u["userKeys"] ?? new JArray());
                    return Antwort(new JObject { ["userKeys"] = new JArray(keys), ["successInfo"] = new JObject { ["successCode"] = "OK" } }, request);
                }
                case "GetUserDetails": {
                    string keyCode = (string)p["keyCode"];
                    JObject user = users.FirstOrDefault(u => (u["userKeys"] ?? new JArray()).Any(k => (string)k["keyCode"] == keyCode));
                    if (user == null)
                        return Antwort(new JObject { ["errorInfo"] = new JObject { ["errorCode"] = "KEY_CODE_DOES_NOT_EXIST", ["errorMessage"] = "Key code " + keyCode + " does not exist" } }, request);
                    var answer = (JObject)user.DeepClone();
                    answer.Remove("clientId");
                    answer.Remove("lastChangeDateTime");
                    answer["requestedKeyCodeActive"] = user["userKeys"].First(k => (string)k["keyCode"] == keyCode)["active"];
                    answer["successInfo"] = new JObject { ["successCode"] = "OK" };
                    return Antwort(answer, request);
                }
                default:
                    throw new ApiError(404, new JObject { ["message"] = "No operation " + path[2] });
            }
        }

        private static JObject Antwort(JObject answer, Received request)
        {
            answer["requestInfo"] = new JObject {
                ["requestCode"] = request.Path.Split('/')[2], ["successful"] = answer["errorInfo"] == null,
                ["executionDurationMSec"] = 0, ["responseSendTimestamp"] = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds() };
            return answer;
        }
    }
}
