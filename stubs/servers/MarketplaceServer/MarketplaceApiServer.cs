// Stands in for the garreRel marketplace API of 008's PelbeZo client: keeps the orders, lines, bookings,
// shippings and invoices of its seed and answers the client's operations on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json.Linq;

namespace MarketplaceServer
{
    public class MarketplaceApiServer : IDisposable
    {
        private class ApiError : Exception
        {
            public readonly int Code;
            public readonly string Field;
            public ApiError(int code, string message, string field = null) : base(message) { Code = code; Field = field; }
        }

        private static readonly Encoding Latin1 = Encoding.GetEncoding("ISO-8859-1");
        private readonly HttpListener m_Listener = new HttpListener();
        private readonly HashSet<string> m_Keys = new HashSet<string>();
        private readonly List<JObject> m_Marketplaces = new List<JObject>();
        private readonly List<JObject> m_CancelReasons = new List<JObject>();
        private readonly List<JObject> m_ReturnReasons = new List<JObject>();
        private readonly List<JObject> m_Orders = new List<JObject>();
        private readonly Dictionary<long, JObject> m_Bookings = new Dictionary<long, JObject>();
        private readonly Dictionary<long, JObject> m_Shippings = new Dictionary<long, JObject>();
        private readonly List<JObject> m_Invoices = new List<JObject>();
        private int m_PerPage = 20;
        private long m_NextId = 1;
        public readonly string BaseUrl;

        public MarketplaceApiServer(int port)
        {
            BaseUrl = "http://127.0.0.1:" + port + "/erp/v1/";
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
        /// Takes {"api_keys":[...], "per_page":20, "marketplaces":[{"marketplace_name":...}],
        /// "cancel_reasons"/"return_reasons":[{"reason":..., "translations":{"de":...}}],
        /// "orders":[{"order_id":1, "booking_id":2, "status":"processed", "exported":false,
        /// "items":[{"lines":[{"id":3}, ...]}, ...]}]}; a line without status is "open", an order's
        /// booking without export flag is not exported. New ids follow the highest id of the seed.
        /// </summary>
        public void Load(JObject data)
        {
            lock (m_Orders) {
                m_Keys.UnionWith((data["api_keys"] ?? new JArray()).Select(k => (string)k));
                if (data["per_page"] != null) m_PerPage = (int)data["per_page"];
                m_Marketplaces.AddRange((data["marketplaces"] ?? new JArray()).Cast<JObject>());
                m_CancelReasons.AddRange((data["cancel_reasons"] ?? new JArray()).Cast<JObject>());
                m_ReturnReasons.AddRange((data["return_reasons"] ?? new JArray()).Cast<JObject>());
                foreach (JObject order in data["orders"] ?? new JArray()) {
                    long id = (long)order["order_id"], booking = (long)order["booking_id"];
                    m_Bookings[booking] = new JObject { ["booking_id"] = booking, ["order_id"] = id, ["exported"] = order["exported"] ?? (JToken)false };
                    order.Remove("exported");
                    foreach (JObject line in Lines(order)) {
                        if (line["status"] == null) line["status"] = "open";
                        m_NextId = Math.Max(m_NextId, (long)line["id"] + 1);
                    }
                    m_Orders.RemoveAll(o => (long)o["order_id"] == id);
                    m_Orders.Add(order);
                    m_NextId = Math.Max(m_NextId, Math.Max(id, booking) + 1);
                }
            }
        }

        /// <summary>A copy of the order as the server keeps it, or null.</summary>
        public JObject Order(long id)
        {
            lock (m_Orders)
                return (JObject)m_Orders.FirstOrDefault(o => (long)o["order_id"] == id)?.DeepClone();
        }

        /// <summary>A copy of the booking as the server keeps it, or null.</summary>
        public JObject Booking(long id)
        {
            lock (m_Orders)
                return m_Bookings.TryGetValue(id, out JObject booking) ? (JObject)booking.DeepClone() : null;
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
                        if (answer == null) answer = Encoding.UTF8.GetBytes(json.ToString());
                    }
                    ctx.Response.StatusCode = 200;
                } catch (Exception ex) {
                    int code = ex is ApiError ? ((ApiError)ex).Code : 400;
                    string field = (ex as ApiError)?.Field;
                    var error = new JObject { ["message"] = field == null ? ex.Message : "The given data was invalid." };
                    if (field != null)
                        error["errors"] = new JObject { [field] = new JArray(ex.Message) };
                    answer = Encoding.UTF8.GetBytes(error.ToString(Newtonsoft.Json.Formatting.None));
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
            string[] path = request.Url.AbsolutePath.Substring(new Uri(BaseUrl).AbsolutePath.Length).Trim('/').Split('/');
            long id = path.Where(IsId).Select(long.Parse).FirstOrDefault();
            string route = request.HttpMethod + " " + string.Join("/", path.Select(p => IsId(p) ? "#" : p));
            NameValueCollection query = request.QueryString;

            // the documents are fetched without the key
            if (route == "GET documents/#/all_combined.pdf" || route == "GET documents/#/label.pdf") {
                JObject shipping = Find(m_Shippings, id, "Shipping");
                JObject invoice = m_Invoices.LastOrDefault(i => (long)i["order_id"] == (long)shipping["order_id"]);
                file = path[2] == "label.pdf"
                    ? Pdf("Label of shipping " + id, "Tracking " + shipping["tracking"]["tracking_number"])
                    : Pdf("Documents of shipping " + id + ", order " + shipping["order_id"],
                          "Invoice " + invoice?["invoice_number"], "Lines " + string.Join(", ", shipping["lines"].Select(l => l["line_id"])));
                return null;
            }
            if (!m_Keys.Contains(request.Headers["x-api-key"] ?? ""))
                throw new ApiError(401, "Unauthenticated.");
            byte[] raw = new byte[0];
            if (request.HasEntityBody)
                using (var ms = new MemoryStream()) { request.InputStream.CopyTo(ms); raw = ms.ToArray(); }
            JObject body = raw.Length > 0 && !(request.ContentType ?? "").StartsWith("multipart/") ? JObject.Parse(Encoding.UTF8.GetString(raw)) : new JObject();

            switch (route) {
                case "GET marketplaces":
                    return Data(new JArray(m_Marketplaces));
                case "GET line_cancel_reasons":
                    return Data(new JArray(m_CancelReasons));
                case "GET line_return_reasons":
                    return Data(new JArray(m_ReturnReasons));
                case "POST line_cancel/#": {
                    JObject line = FindLine(id, out JObject order);
                    CheckReason(m_CancelReasons, body);
                    if ((string)line["status"] != "open")
                        throw new ApiError(409, "Line " + id + " is " + line["status"]);
                    line["status"] = "cancelled";
                    line["cancel_reason"] = body["reason"];
                    UpdateStatus(order);
                    return Data(new JObject { ["line_id"] = id, ["status"] = line["status"] });
                }
                case "POST line_return/#": {
                    JObject line = FindLine(id, out JObject order);
                    CheckReason(m_ReturnReasons, body);
                    if ((string)line["status"] != "shipped")
                        throw new ApiError(409, "Line " + id + " is " + line["status"]);
                    long booking = m_NextId++;
                    line["status"] = "returned";
                    line["return_reason"] = body["reason"];
                    line["return_booking_id"] = booking;
                    m_Bookings[booking] = new JObject {
                        ["booking_id"] = booking, ["order_id"] = order["order_id"], ["line_id"] = id, ["reason"] = body["reason"], ["exported"] = false };
                    return Data(new JObject { ["order_id"] = order["order_id"], ["booking_id"] = booking, ["line_id"] = id });
                }
                case "PATCH booking_id/#": {
                    JObject booking = Find(m_Bookings, id, "Booking");
                    if (body["exported"]?.Type != JTokenType.Boolean)
                        throw new ApiError(422, "The exported field must be true or false.", "exported");
                    booking["exported"] = body["exported"];
                    return Data(booking);
                }
                case "GET lines_returned":
                    return Page(m_Bookings.Values.Where(b => b["line_id"] != null && Matches(b["exported"], query["exported"]))
                        .Select(b => new JObject { ["order_id"] = b["order_id"], ["booking_id"] = b["booking_id"], ["line_id"] = b["line_id"], ["reason"] = b["reason"] }), query);
                case "GET orders":
                    return Page(m_Orders.Where(o => Matches(m_Bookings[(long)o["booking_id"]]["exported"], query["exported"])
                                                    && (query["cancelled"] == null || ((string)o["status"] == "cancelled") == bool.Parse(query["cancelled"]))
                                                    && (query["status"] == null || (string)o["status"] == query["status"])), query);
                case "GET orders/#":
                    return Data(FindOrder(id));
                case "POST shipping/#":
                    return Data(new JObject { ["shipping_id"] = Ship(FindOrder(id), body) });
                case "GET shipping/#":
                    FindOrder(id);
                    return Data(new JArray(m_Shippings.Values.Where(s => (long)s["order_id"] == id)));
                case "GET shipping/documents/#": {
                    JObject shipping = Find(m_Shippings, id, "Shipping");
                    var invoiced = m_Invoices.Where(i => (long)i["order_id"] == (long)shipping["order_id"]).SelectMany(i => i["line_ids"]).Select(l => (long)l);
                    if (shipping["lines"].Any(l => !invoiced.Contains((long)l["line_id"])))
                        return Data(new JObject { ["shipping_id"] = id, ["status"] = "invoice_unavailable" });
                    return Data(new JObject {
                        ["shipping_id"] = id, ["status"] = "completed",
                        ["all_combined"] = BaseUrl + "documents/" + id + "/all_combined.pdf",
                        ["shipping_label"] = shipping["own_tracking"] != null ? null : BaseUrl + "documents/" + ((string)shipping["label_addition_id"] ?? id.ToString()) + "/label.pdf" });
                }
                case "GET shipping/tracking/#": {
                    JObject shipping = Find(m_Shippings, id, "Shipping");
                    return Data(new JObject { ["shipping_id"] = id, ["tracking"] = shipping["tracking"] });
                }
                case "POST upload/invoice/#":
                    return Data(UploadInvoice(FindOrder(id), Multipart(request, raw)));
                default:
                    throw new ApiError(404, "No operation " + route);
            }
        }

        // ships the body's lines (all open lines of the order) as one new shipping
        private long Ship(JObject order, JObject body)
        {
            var lines = (body["lines"] ?? new JArray()).ToList();
            if (lines.Count == 0)
                throw new ApiError(422, "The lines field is required.", "lines");
            var orderLines = lines.Select(l => Lines(order).FirstOrDefault(o => (long)o["id"] == (long)l["line_id"])
                                               ?? throw new ApiError(422, "Line " + l["line_id"] + " is no line of order " + order["order_id"], "lines")).ToList();
            JObject closed = orderLines.FirstOrDefault(l => (string)l["status"] != "open");
            if (closed != null)
                throw new ApiError(409, "Line " + closed["id"] + " is " + closed["status"]);
            string addition = (string)body["label_addition_id"];
            if (!string.IsNullOrEmpty(addition) && !m_Shippings.Values.Any(s => (string)s["shipping_id"] == addition && (long)s["order_id"] == (long)order["order_id"]))
                throw new ApiError(422, "Shipping " + addition + " is no shipping of order " + order["order_id"], "label_addition_id");
            long shippingId = m_NextId++;
            for (int i = 0; i < lines.Count; i++) {
                orderLines[i]["status"] = "shipped";
                orderLines[i]["shipping_id"] = shippingId;
                orderLines[i]["erp_line_id"] = lines[i]["erp_line_id"];
            }
            UpdateStatus(order);
            JToken own = body["tracking"] != null && body["tracking"].HasValues ? body["tracking"] : null;
            var shipping = m_Shippings[shippingId] = new JObject {
                ["shipping_id"] = shippingId, ["order_id"] = order["order_id"], ["erp_store_id"] = body["erp_store_id"], ["lines"] = new JArray(lines),
                ["tracking"] = own ?? new JObject { ["tracking_number"] = "PZ" + shippingId.ToString("D10") } };
            if (!string.IsNullOrEmpty(addition))
                shipping["label_addition_id"] = addition;
            if (own != null)
                shipping["own_tracking"] = true;
            return shippingId;
        }

        private JObject UploadInvoice(JObject order, Dictionary<string, byte[]> form)
        {
            string number = form.ContainsKey("invoice_number") ? Latin1.GetString(form["invoice_number"]).Trim() : "";
            if (number == "")
                throw new ApiError(422, "The invoice number field is required.", "invoice_number");
            var lineIds = new JArray();
            foreach (string l in (form.ContainsKey("line_ids") ? Latin1.GetString(form["line_ids"]) : "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) {
                if (!long.TryParse(l.Trim(), out long lineId) || !Lines(order).Any(o => (long)o["id"] == lineId))
                    throw new ApiError(422, "Line " + l.Trim() + " is no line of order " + order["order_id"], "line_ids");
                lineIds.Add(lineId);
            }
            if (lineIds.Count == 0)
                throw new ApiError(422, "The line ids field is required.", "line_ids");
            if (!form.ContainsKey("invoice") || !Latin1.GetString(form["invoice"]).StartsWith("%PDF"))
                throw new ApiError(422, "The invoice must be a PDF file.", "invoice");
            var invoice = new JObject { ["order_id"] = order["order_id"], ["invoice_number"] = number, ["line_ids"] = lineIds, ["size"] = form["invoice"].Length };
            m_Invoices.Add(invoice);
            return invoice;
        }

        private static bool IsId(string segment)
        {
            return segment.Length > 0 && segment.All(char.IsDigit);
        }

        private static JObject Data(JToken data)
        {
            return new JObject { ["data"] = data };
        }

        private static bool Matches(JToken flag, string wanted)
        {
            return wanted == null || (bool)flag == bool.Parse(wanted);
        }

        private static IEnumerable<JObject> Lines(JObject order)
        {
            return (order["items"] ?? new JArray()).SelectMany(i => i["lines"] ?? new JArray()).Cast<JObject>();
        }

        // an order none of whose lines is open is shipped, or cancelled when all its lines are
        private static void UpdateStatus(JObject order)
        {
            var lines = Lines(order).ToList();
            if (lines.All(l => (string)l["status"] == "cancelled"))
                order["status"] = "cancelled";
            else if (lines.All(l => (string)l["status"] != "open"))
                order["status"] = "shipped";
        }

        private static void CheckReason(List<JObject> reasons, JObject body)
        {
            if (!reasons.Any(r => (string)r["reason"] == (string)body["reason"]))
                throw new ApiError(422, "The selected reason is invalid.", "reason");
        }

        private static JObject Find(Dictionary<long, JObject> items, long id, string what)
        {
            if (!items.TryGetValue(id, out JObject item))
                throw new ApiError(404, what + " " + id + " not found");
            return item;
        }

        private JObject FindOrder(long id)
        {
            return m_Orders.FirstOrDefault(o => (long)o["order_id"] == id) ?? throw new ApiError(404, "Order " + id + " not found");
        }

        private JObject FindLine(long id, out JObject order)
        {
            order = m_Orders.FirstOrDefault(o => Lines(o).Any(l => (long)l["id"] == id));
            if (order == null)
                throw new ApiError(404, "Line " + id + " not found");
            return Lines(order).First(l => (long)l["id"] == id);
        }

        private JObject Page(IEnumerable<JObject> items, NameValueCollection query)
        {
            int page = query["page"] != null ? int.Parse(query["page"]) : 1;
            int total = items.Count();
            return new JObject {
                ["data"] = new JArray(items.Skip((page - 1) * m_PerPage).Take(m_PerPage)),
                ["meta"] = new JObject {
                    ["current_page"] = page, ["last_page"] = Math.Max(1, (total + m_PerPage - 1) / m_PerPage), ["per_page"] = m_PerPage, ["total"] = total } };
        }

        // the fields of a multipart/form-data body by name, each as its bytes
        private static Dictionary<string, byte[]> Multipart(HttpListenerRequest request, byte[] raw)
        {
            Match boundary = Regex.Match(request.ContentType ?? "", "^multipart/form-data;.*boundary=\"?([^\";]+)");
            if (!boundary.Success)
                throw new ApiError(415, "multipart/form-data expected");
            var form = new Dictionary<string, byte[]>();
            foreach (string part in Latin1.GetString(raw).Split(new[] { "--" + boundary.Groups[1].Value }, StringSplitOptions.None)) {
                int head = part.IndexOf("\r\n\r\n");
                Match name = head < 0 ? Match.Empty : Regex.Match(part.Substring(0, head), "\\bname=\"([^\"]*)\"");
                if (!name.Success)
                    continue;
                string value = part.Substring(head + 4);
                // A field name sent more than once keeps only its last value here, unlike
                // multipart/form-data as RFC 7578 defines it, which allows several parts with the
                // same name.
                form[name.Groups[1].Value] = Latin1.GetBytes(value.EndsWith("\r\n") ? value.Substring(0, value.Length - 2) : value);
            }
            return form;
        }

        // a one-page PDF showing the lines
        private static byte[] Pdf(params string[] lines)
        {
            string content = "BT /F1 12 Tf 50 780 Td 16 TL " + string.Concat(lines.Select(l => "(" + l.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj T* ")) + "ET";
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
            return Latin1.GetBytes(pdf.ToString());
        }
    }
}
