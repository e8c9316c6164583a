// Stands in for the marketplace order API (v2) of 013's AlnoNorOrder: keeps the orders, stores and
// parcel options it is given and answers the order, shipping and master data operations on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace OrderServer
{
    public class OrderApiServer : IDisposable
    {
        private class ApiError : Exception
        {
            public readonly int Code;
            public ApiError(int code, string message) : base(message) { Code = code; }
        }

        private readonly HttpListener m_Listener = new HttpListener();
        private readonly List<JObject> m_Orders = new List<JObject>();
        private readonly List<JObject> m_Stores = new List<JObject>();
        private readonly List<JObject> m_Parcels = new List<JObject>();
        private readonly Dictionary<int, JObject> m_Shippings = new Dictionary<int, JObject>();
        private int m_NextId = 1;
        public readonly string BaseUrl;

        public OrderApiServer(int port)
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

        /// <summary>
        /// Takes {"orders":[{"id":1,"lines":[{"id":11},...],...}], "stores":[{"id":5,...}], "parcels":[...]};
        /// an order or line without status is "open", an order without export flag is not exported.
        /// </summary>
        public void Load(JObject data)
        {
            lock (m_Orders) {
                foreach (JObject order in data["orders"] ?? new JArray()) {
                    if (order["status"] == null) order["status"] = "open";
                    if (order["exported"] == null) order["exported"] = false;
                    foreach (JObject line in order["lines"] ?? new JArray())
                        if (line["status"] == null) line["status"] = "open";
                    m_Orders.RemoveAll(o => (int)o["id"] == (int)order["id"]);
                    m_Orders.Add(order);
                }
                m_Stores.AddRange((data["stores"] ?? new JArray()).Cast<JObject>());
                m_Parcels.AddRange((data["parcels"] ?? new JArray()).Cast<JObject>());
            }
        }

        /// <summary>A copy of the order as the server keeps it, or null.</summary>
        public JObject Order(int id)
        {
            lock (m_Orders)
                return (JObject)m_Orders.FirstOrDefault(o => (int)o["id"] == id)?.DeepClone();
        }

        private void Serve()
        {
            while (m_Listener.IsListening) {
                HttpListenerContext ctx;
                try { ctx = m_Listener.GetContext(); } catch { return; }
                byte[] answer;
                try {
                    lock (m_Orders) {
                        JToken json = Answer(ctx.Request, out answer);
                        if (answer == null) answer = json == null ? new byte[0] : Encoding.UTF8.GetBytes(json.ToString());
                    }
                    ctx.Response.StatusCode = answer.Length == 0 ? 204 : 200;
                } catch (Exception ex) {
                    int code = ex is ApiError ? ((ApiError)ex).Code : 400;
                    answer = Encoding.UTF8.GetBytes(new JObject { ["code"] = code, ["message"] = ex.Message }.ToString(Newtonsoft.Json.Formatting.None));
                    ctx.Response.StatusCode = code;
                }
                try {
                    ctx.Response.ContentType = ctx.Request.Url.AbsolutePath.EndsWith(".pdf") ? "application/pdf" : "application/json";
                    ctx.Response.ContentLength64 = answer.Length;
                    ctx.Response.OutputStream.Write(answer, 0, answer.Length);
                    ctx.Response.Close();
                } catch (HttpListenerException) { }
            }
        }

        private JToken Answer(HttpListenerRequest request, out byte[] file)
        {
            file = null;
            string[] path = request.Url.AbsolutePath.Trim('/').Split('/');
            int id = path.Where(p => p.All(char.IsDigit) && p.Length > 0).Select(int.Parse).FirstOrDefault();
            string route = request.HttpMethod + " " + string.Join("/", path.Select(p => p.All(char.IsDigit) && p.Length > 0 ? "#" : p));
            NameValueCollection query = request.QueryString;

            // the shipping documents are fetched without the keys
            if (route == "GET documents/#/combinedDocuments.pdf" || route == "GET documents/#/combinedShipping.pdf") {
                JObject shipping = Find(m_Shippings.Values, id, "Shipping");
                file = Pdf(path[2].Replace(".pdf", "") + " of shipping " + id + ", order " + shipping["orderId"]);
                return null;
            }
            if (string.IsNullOrEmpty(request.Headers["access-key"]) || string.IsNullOrEmpty(request.Headers["secret-key"]))
                throw new ApiError(401, "access-key and secret-key required");
            JObject body = request.HasEntityBody ? JObject.Parse(new StreamReader(request.InputStream).ReadToEnd()) : new JObject();

            switch (route) {
                case "GET orders":
                    return Page(m_Orders.Where(o => query["exported"] == null || (bool)o["exported"] == bool.Parse(query["exported"])), query);
                case "GET orders/#":
                    return Find(m_Orders, id, "Order");
                case "PATCH orders/#": {
                    JObject order = Find(m_Orders, id, "Order");
                    if (body["exported"] != null) order["exported"] = body["exported"];
                    if (body["erpOrderId"] != null) order["erpOrderId"] = body["erpOrderId"];
                    return null;
                }
                case "GET orders/#/status":
                    return new JObject { ["status"] = Find(m_Orders, id, "Order")["status"] };
                case "PATCH orders/#/status":
                    Find(m_Orders, id, "Order")["status"] = body["status"];
                    return null;
                case "POST orders/#/shipParcel": {
                    JObject order = Find(m_Orders, id, "Order");
                    var lines = order["lines"].Where(l => (string)l["status"] == "open").ToList();
                    if (lines.Count == 0)
                        throw new ApiError(409, "Order " + id + " has no open line to ship");
                    int shippingId = m_NextId++;
                    foreach (JToken line in lines) {
                        line["status"] = "shipped";
                        line["shippingId"] = shippingId;
                    }
                    order["status"] = "shipped";
                    m_Shippings[shippingId] = new JObject {
                        ["id"] = shippingId, ["orderId"] = id, ["status"] = "success", ["parcel"] = body,
                        ["path"] = new JObject {
                            ["combinedDocuments"] = BaseUrl + "documents/" + shippingId + "/combinedDocuments.pdf",
                            ["combinedShipping"] = BaseUrl + "documents/" + shippingId + "/combinedShipping.pdf" },
                        ["trackings"] = new JObject { ["shipping"] = "SHP" + shippingId.ToString("D9"), ["return"] = "RET" + shippingId.ToString("D9") } };
                    return new JObject { ["shippingId"] = shippingId };
                }
                case "POST orders/#/cancel": {
                    JObject order = Find(m_Orders, id, "Order");
                    JToken line = Find(order["lines"], (int)body["lineId"], "Line");
                    if ((string)line["status"] != "open")
                        throw new ApiError(409, "Line " + line["id"] + " is " + line["status"]);
                    line["status"] = "cancelled";
                    line["cancelReason"] = body["reason"];
                    line["cancellationId"] = m_NextId++;
                    if (order["lines"].All(l => (string)l["status"] == "cancelled"))
                        order["status"] = "cancelled";
                    return new JObject { ["cancellationId"] = line["cancellationId"] };
                }
                case "POST orders/#/return": {
                    JToken line = Find(Find(m_Orders, id, "Order")["lines"], (int)body["lineId"], "Line");
                    if ((string)line["status"] != "shipped")
                        throw new ApiError(409, "Line " + line["id"] + " is " + line["status"]);
                    line["status"] = "returned";
                    line["returnReason"] = body["reason"];
                    line["returnId"] = m_NextId++;
                    return new JObject { ["returnId"] = line["returnId"] };
                }
                case "GET orders/line/shipping/#":
                    return new JObject { ["shippingId"] = FindLine(id)["shippingId"] };
                case "PATCH orders/line/#/store":
                    FindLine(id)["storeId"] = Find(m_Stores, (int)body["storeId"], "Store")["id"];
                    return null;
                case "GET orders/shipping/#":
                    return Find(m_Shippings.Values, id, "Shipping");
                case "GET parcels":
                    return Page(m_Parcels, query);
                case "GET stores":
                    return Page(m_Stores, query);
                case "GET store/#":
                    return Find(m_Stores, id, "Store");
                default:
                    throw new ApiError(404, "No operation " + route);
            }
        }

        private static JObject Find(IEnumerable<JToken> items, int id, string what)
        {
            JToken item = items.FirstOrDefault(i => (int)i["id"] == id);
            if (item == null)
                throw new ApiError(404, what + " " + id + " not found");
            return (JObject)item;
        }

        private JToken FindLine(int lineId)
        {
            return Find(m_Orders.SelectMany(o => o["lines"]), lineId, "Line");
        }

        private static JObject Page(IEnumerable<JObject> items, NameValueCollection query)
        {
            int page = query["page"] != null ? int.Parse(query["page"]) : 1;
            int count = query["count"] != null ? int.Parse(query["count"]) : 20;
            return new JObject {
                ["page"] = page, ["count"] = count, ["total"] = items.Count(),
                ["items"] = new JArray(items.Skip((page - 1) * count).Take(count)) };
        }

        // a one-page PDF showing the text
        private static byte[] Pdf(string text)
        {
            string content = "BT /F1 12 Tf 50 780 Td (" + text + ") Tj ET";
            string[] objects = {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
                "<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>" };
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Length; i++) {
                offsets.Add(pdf.Length);
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 ").Append(objects.Length + 1).Append("\n0000000000 65535 f \n");
            foreach (int offset in offsets)
                pdf.Append(offset.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objects.Length + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return Encoding.ASCII.GetBytes(pdf.ToString());
        }
    }
}
