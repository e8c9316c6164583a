// Stand-in for the carriers' services (DHL business customer shipping v2.2/v3.1 and returns, DPD Cloud and
// LoginService, ParcelOne, Austrian Post shipping service, ChannelGuru's Amazon Prime labels), written from what
// NorveTor's and MiroRo's clients send.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using System.Xml.Linq;

namespace CarrierServers
{
    public class CarrierHost : IDisposable
    {
        class Shipment { public string Carrier; public byte[] Pdf; public bool Cancelled; }

        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static long s_counter = DateTime.UtcNow.Ticks / 10000 % 100000000;

        readonly ConcurrentDictionary<string, Shipment> m_shipments = new ConcurrentDictionary<string, Shipment>();
        readonly ConcurrentDictionary<string, string> m_tokens = new ConcurrentDictionary<string, string>(), m_primeLabels = new ConcurrentDictionary<string, string>();
        readonly HttpServer m_http, m_https;

        public int HttpPort => m_http.Port;
        public int HttpsPort => m_https.Port;

        /// <summary>Starts the plain server (DPD, Austrian Post) and the TLS server (DHL) on 127.0.0.1.</summary>
        public CarrierHost(int httpPort = 18090, int httpsPort = 18453)
        {
            var cert = new X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loopback.pfx"), "loopback");
            m_http = new HttpServer(httpPort, null, Route);
            m_https = new HttpServer(httpsPort, cert, Route);
        }

        public void Dispose() { m_http.Dispose(); m_https.Dispose(); }

        string NewNumber(string prefix, int len) => prefix + Interlocked.Increment(ref s_counter).ToString().PadLeft(len - prefix.Length, '0');

        string LabelUrl(string no) => "https://localhost:" + HttpsPort + "/labels/" + no + ".pdf";

        string Store(string carrier, string prefix, int len, params string[] lines)
        {
            string no = NewNumber(prefix, len);
            var all = new List<string> { carrier, "Sendungsnummer: " + no, "" };
            all.AddRange(lines);
            m_shipments[no] = new Shipment { Carrier = carrier, Pdf = LabelPdf.Create(all) };
            return no;
        }

        Shipment Known(string carrier, string no)
        {
            Shipment s;
            return no != null && m_shipments.TryGetValue(no.Trim(), out s) && s.Carrier == carrier && !s.Cancelled ? s : null;
        }

        HttpResponse Route(HttpRequest req)
        {
            string path = req.Path.Split('?')[0].TrimEnd('/');
            if (req.Method == "GET" && path.StartsWith("/labels/"))
            {
                Shipment s;
                string no = Path.GetFileNameWithoutExtension(path);
                if (m_shipments.TryGetValue(no, out s) && !s.Cancelled)
                    return new HttpResponse { ContentType = "application/pdf", Body = s.Pdf };
                return HttpResponse.Text(404, "text/plain", "unknown label");
            }
            if (path.StartsWith("/dhl/"))
            {
                // The DHL gateway asks for HTTP Basic first, as the real one does.
                string auth = req.Header("Authorization");
                // The Basic check only needs a non-empty user name in the decoded credentials and
                // never compares the name or password with anything, unlike the real DHL gateway,
                // which refuses unknown credentials with 401.
                if (auth == null || !auth.StartsWith("Basic ") || Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6))).Split(':')[0].Length == 0)
                {
                    var r = HttpResponse.Text(401, "text/plain", "Unauthorized");
                    r.Headers["WWW-Authenticate"] = "Basic realm=\"cig\"";
                    return r;
                }
                if (path == "/dhl/rest/returns") return DhlReturn(req);
                if (path == "/dhl/v2") return SoapReply(DhlSoap(req, 2));
                if (path == "/dhl/v3") return SoapReply(DhlSoap(req, 3));
            }
            if (path == "/dpd/cloud") return SoapReply(DpdCloud(req));
            if (path == "/dpd/login") return SoapReply(DpdLogin(req));
            if (path == "/dpd/shipment44") return SoapReply(DpdStoreOrders(req));
            if (path == "/postat") return SoapReply(PostAT(req));
            if (path == "/parcelone") return SoapReply(ParcelOne(req));
            if (path == "/channelguru/authentication_token" && req.Method == "POST") return ChannelGuruToken(req);
            if (path.StartsWith("/channelguru/amazon_shippings/") && req.Method == "GET") return ChannelGuruShipping(req, path.Substring("/channelguru/amazon_shippings/".Length));
            return HttpResponse.Text(404, "text/plain", "no service at " + path);
        }

        static XElement Body(HttpRequest req) => XDocument.Parse(req.Body).Root.Elements().First(e => e.Name.LocalName == "Body").Elements().First();
        static XElement Find(XElement e, string local) => e?.Descendants().FirstOrDefault(d => d.Name.LocalName == local);
        static string V(XElement e, string local) => Find(e, local)?.Value.Trim() ?? "";

        static HttpResponse SoapReply(XElement content) =>
            HttpResponse.Text(content.Name == Soap + "Fault" ? 500 : 200, "text/xml; charset=utf-8", new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "s", Soap), new XElement(Soap + "Body", content)).ToString(SaveOptions.DisableFormatting));

        static IEnumerable<string> Lines(string title, XElement addr, params string[] names) =>
            new[] { title }.Concat(names.Select(n => V(addr, n)).Where(v => v.Length > 0)).Concat(new[] { "" });

        // ---------------- DHL business customer shipping (SOAP 1.1, v2.2 and v3.1) ----------------

        // Mono's WCF client writes (and reads) the body element without namespace, its content in the service namespace.
        XElement DhlSoap(HttpRequest req, int version)
        {
            XNamespace ns = version == 2 ? "http://dhl.de/webservices/businesscustomershipping" : "http://dhl.de/webservices/businesscustomershipping/3.0";
            XElement body = Body(req);
            string op = body.Name.LocalName;
            Func<string, string, string[], XElement> status = (code, text, msgs) =>
                new XElement(ns + "Status", new XElement(ns + "statusCode", code), new XElement(ns + "statusText", text), msgs.Select(m => new XElement(ns + "statusMessage", m)));
            XElement version_ = new XElement(ns + "Version", new XElement(ns + "majorRelease", version.ToString()), new XElement(ns + "minorRelease", version == 2 ? "2" : "1"));
            bool b64 = V(body, "labelResponseType") == "B64";
            Func<string, string, XElement> label = (elem, no) => new XElement(ns + (b64 ? elem + "Data" : elem + "Url"), b64 ? Convert.ToBase64String(m_shipments[no].Pdf) : LabelUrl(no));

            if (op == "Version")
                return new XElement("GetVersionResponse", version_);

            if (op == "CreateShipmentOrderRequest")
            {
                XElement order = Find(body, "ShipmentOrder");
                XElement receiver = Find(order, "Receiver");
                XElement shipper = Find(order, "Shipper");
                XElement details = Find(order, "ShipmentDetails");
                var errors = new List<string>();
                if (V(details, "product").Length == 0) errors.Add("Please enter a product.");
                if (V(details, "accountNumber").Length != 14) errors.Add("The account number is invalid.");
                if (receiver == null || V(receiver, "name1").Length == 0) errors.Add("Please enter the receiver's name.");
                XElement recAddr = receiver?.Elements().FirstOrDefault(e => new[] { "Address", "Packstation", "Postfiliale", "ParcelShop" }.Contains(e.Name.LocalName));
                if (recAddr == null) errors.Add("Please enter the receiver's address.");
                else if (V(recAddr, "zip").Length == 0 || V(recAddr, "city").Length == 0) errors.Add("The postcode or city of the receiver is missing.");
                if (Find(details, "CashOnDelivery")?.Attribute("active")?.Value == "1" && Find(details, "BankData") == null) errors.Add("Bank data are required for cash on delivery.");
                if (errors.Count > 0)
                    return new XElement("CreateShipmentOrderResponse", version_, status("1101", "Hard validation error occured.", errors.ToArray()),
                        new XElement(ns + "CreationState", new XElement(ns + "sequenceNumber", V(order, "sequenceNumber")),
                            new XElement(ns + "LabelData", status("1101", "Hard validation error occured.", errors.ToArray()))));

                string[] lines = Lines("Absender:", shipper, "name1", "name2", "streetName", "streetNumber", "zip", "city")
                    .Concat(Lines("Empfänger:", receiver, "name1", "name2", "name3", "streetName", "streetNumber", "packstationNumber", "postfilialNumber", "parcelShopNumber", "postNumber", "zip", "city", "countryISOCode"))
                    .Concat(new[] { "Produkt: " + V(details, "product"), "Versanddatum: " + V(details, "shipmentDate"), "Referenz: " + V(details, "customerReference") }).ToArray();
                string no = Store("DHL", "0034", 20, lines);
                var labelData = new XElement(ns + "LabelData", status("0", "ok", new string[0]));
                var state = new XElement(ns + "CreationState", new XElement(ns + "sequenceNumber", V(order, "sequenceNumber")));
                if (version == 2)
                {
                    labelData.Add(new XElement(ns + "shipmentNumber", no), label("label", no));
                    state.Add(labelData);
                }
                else
                {
                    state.Add(new XElement(ns + "shipmentNumber", no));
                    labelData.Add(label("label", no));
                    if (V(details, "returnShipmentAccountNumber").Length > 0)
                    {
                        string ret = Store("DHL", "0035", 20, Lines("Retoure an:", shipper, "name1", "streetName", "streetNumber", "zip", "city").ToArray());
                        state.Add(new XElement(ns + "returnShipmentNumber", ret));
                        if (V(body, "combinedPrinting") == "0") labelData.Add(label("returnLabel", ret));
                    }
                    if (Find(order, "ExportDocument") != null)
                    {
                        XElement exp = Find(order, "ExportDocument");
                        string ex = Store("DHL", "0036", 20, new[] { "Zollinhaltserklärung", "Rechnung: " + V(exp, "invoiceNumber") }
                            .Concat(exp.Elements().Where(e => e.Name.LocalName == "ExportDocPosition").Select(p => V(p, "amount") + " x " + V(p, "description") + " " + V(p, "customsValue"))).ToArray());
                        labelData.Add(label("exportLabel", ex));
                    }
                    state.Add(labelData);
                }
                return new XElement("CreateShipmentOrderResponse", version_, status("0", "ok", new string[0]), state);
            }

            // Only the first shipmentNumber in the request is looked up, and one status answers
            // for the whole call, whereas the real DHL service reports a separate state for each
            // shipment number it is sent.
            string[] numbers = body.Elements().Where(e => e.Name.LocalName == "shipmentNumber").Select(e => e.Value.Trim()).ToArray();
            string first = numbers.FirstOrDefault();
            Shipment known = Known("DHL", first);
            XElement unknown = status("2000", "Unknown shipment number.", new[] { "Unknown shipment number: " + first });
            switch (op)
            {
                case "DeleteShipmentOrderRequest":
                    if (known != null) known.Cancelled = true;
                    return new XElement("DeleteShipmentOrderResponse", version_, known != null ? status("0", "ok", new string[0]) : unknown);
                case "DoManifestRequest":
                    return new XElement("DoManifestResponse", version_, known != null ? status("0", "ok", new string[0]) : unknown);
                case "GetLabelRequest":
                    if (known == null) return new XElement("GetLabelResponse", version_, unknown);
                    return new XElement("GetLabelResponse", version_, status("0", "ok", new string[0]),
                        new XElement(ns + "LabelData", status("0", "ok", new string[0]), new XElement(ns + "shipmentNumber", first), label("label", first)));
                case "GetExportDocRequest":
                    if (known == null) return new XElement("GetExportDocResponse", version_, unknown);
                    return new XElement("GetExportDocResponse", version_, status("0", "ok", new string[0]),
                        new XElement(ns + "ExportDocData", new XElement(ns + "shipmentNumber", first), status("0", "ok", new string[0]), new XElement(ns + "exportDocURL", LabelUrl(first))));
                case "GetManifestRequest":
                    // The manifest lists every DHL shipment that is not cancelled, whatever
                    // manifestDate asks for. The real service returns the manifest of that date
                    // only.
                    byte[] manifest = LabelPdf.Create(new[] { "Manifest " + V(body, "manifestDate") }.Concat(m_shipments.Where(s => s.Value.Carrier == "DHL" && !s.Value.Cancelled).Select(s => s.Key)));
                    return new XElement("GetManifestResponse", version_, status("0", "ok", new string[0]), new XElement(ns + "manifestData", Convert.ToBase64String(manifest)));
            }
            return new XElement(Soap + "Fault", new XElement("faultcode", "s:Client"), new XElement("faultstring", "Unknown operation " + op));
        }

        // ---------------- DHL returns (REST, POST /returns/) ----------------

        HttpResponse DhlReturn(HttpRequest req)
        {
            var json = new JavaScriptSerializer();
            Func<int, string, HttpResponse> error = (code, detail) => HttpResponse.Text(code, "application/json", json.Serialize(new Dictionary<string, object> { { "code", code }, { "detail", detail } }));
            // Any value of the user token is accepted as long as the header is present, unlike the
            // real DHL returns API, which checks the token.
            if (req.Header("DPDHL-User-Authentication-Token") == null) return error(401, "Missing user authentication token.");
            var order = json.Deserialize<Dictionary<string, object>>(req.Body);
            var addr = order.ContainsKey("senderAddress") ? order["senderAddress"] as Dictionary<string, object> : null;
            Func<string, string> a = k => addr != null && addr.ContainsKey(k) && addr[k] != null ? addr[k].ToString() : "";
            if (!order.ContainsKey("receiverId") || (order["receiverId"] ?? "").ToString().Length == 0) return error(400, "receiverId is missing.");
            if (addr == null || a("postCode").Length == 0 || a("city").Length == 0 || a("name1").Length == 0) return error(400, "senderAddress is incomplete.");
            string no = Store("DHL", "0037", 20, "Retoure", "Absender:", a("name1"), a("name2"), a("streetName") + " " + a("houseNumber"), a("postCode") + " " + a("city"), "", "Empfänger: " + order["receiverId"]);
            // The routing code is the same fixed string for every return. The real service gives
            // each return its own.
            return HttpResponse.Text(201, "application/json", json.Serialize(new Dictionary<string, object> { { "shipmentNumber", no }, { "labelData", Convert.ToBase64String(m_shipments[no].Pdf) }, { "routingCode", "40327653113+99000933090010" } }));
        }

        // ---------------- DPD Cloud web service (SOAP 1.1) ----------------

        XElement DpdCloud(HttpRequest req)
        {
            XNamespace ns = "https://cloud.dpd.com/";
            XElement body = Body(req);
            Func<int, string, string, XElement> err = (id, code, msg) =>
                new XElement(ns + "ErrorDataType", new XElement(ns + "ErrorID", id), new XElement(ns + "ErrorCode", code), new XElement(ns + "ErrorMsgLong", msg));
            var errors = new List<XElement>();
            if (V(body, "Name").Length == 0 || Find(body, "PartnerCredentials") == null) errors.Add(err(1, "PARTNER_CREDENTIALS", "Partner credentials are missing."));
            if (body.Name.LocalName == "getParcelShopFinder")
                return new XElement(ns + "getParcelShopFinderResponse", new XElement(ns + "getParcelShopFinderResult",
                    new XElement(ns + "Ack", errors.Count == 0), new XElement(ns + "ParcelShopList"), errors.Count > 0 ? new XElement(ns + "ErrorDataList", errors) : null));

            XElement ship = Find(body, "ShipAddress");
            XElement parcel = Find(body, "ParcelData");
            foreach (string f in new[] { "Street", "ZipCode", "City", "Country" })
                if (V(ship, f).Length == 0) errors.Add(err(errors.Count + 1, "INVALID_" + f.ToUpper(), "The recipient's " + f + " is missing or invalid."));
            if (V(parcel, "Reference1").Length > 35) errors.Add(err(errors.Count + 1, "REFERENCE1_TOO_LONG", "Reference1 is longer than 35 characters."));
            var result = new XElement(ns + "setOrderResult", new XElement(ns + "Ack", errors.Count == 0));
            if (errors.Count > 0)
                result.Add(new XElement(ns + "ErrorDataList", errors));
            else if (V(body, "OrderAction") == "startOrder")
            {
                string no = Store("DPD", "0", 14, new[] { "Empfänger:" }.Concat(new[] { "Company", "Name", "Street", "HouseNo", "ZipCode", "City", "Country" }.Select(f => V(ship, f)).Where(v => v.Length > 0))
                    .Concat(new[] { "", "Produkt: " + V(parcel, "ShipService"), "Gewicht: " + V(parcel, "Weight") + " kg", "Referenz: " + V(parcel, "Reference1"), "Format: " + V(body, "LabelSize") }).ToArray());
                result.Add(new XElement(ns + "LabelResponse", new XElement(ns + "LabelPDF", Convert.ToBase64String(m_shipments[no].Pdf)),
                    new XElement(ns + "LabelDataList", new XElement(ns + "LabelDataType", new XElement(ns + "ParcelNo", no)))));
            }
            return new XElement(ns + "setOrderResponse", result);
        }

        // ---------------- DPD LoginService 2.0 ----------------

        XElement DpdLogin(HttpRequest req)
        {
            XElement body = Body(req);
            string id = V(body, "delisId");
            // Any non-empty delisId and password log in. The token is a fresh random value that is
            // not stored, and the depot is fixed. The real LoginService checks the account and
            // takes the depot from it.
            if (id.Length == 0 || V(body, "password").Length == 0)
                return new XElement(Soap + "Fault", new XElement("faultcode", "s:Client"), new XElement("faultstring", "LOGIN_5: The login failed."));
            XNamespace ns = "http://dpd.com/common/service/LoginService/2.0";
            XNamespace tns = "http://dpd.com/common/service/types/LoginService/2.0";
            return new XElement(ns + "getAuthResponse", new XElement(ns + "return",
                new XElement(tns + "authToken", Guid.NewGuid().ToString("N")), new XElement(tns + "depot", "0163")));
        }

        // ---------------- DPD ShipmentService 4.4 (storeOrders) ----------------

        XElement DpdStoreOrders(HttpRequest req)
        {
            XElement env = XDocument.Parse(req.Body).Root;
            XElement auth = Find(env, "authentication");
            // storeOrders accepts any non-empty delisId and authToken, including tokens DpdLogin
            // never issued, unlike the real DPD service, which refuses unknown tokens.
            if (V(auth, "delisId").Length == 0 || V(auth, "authToken").Length == 0)
                return new XElement(Soap + "Fault", new XElement("faultcode", "s:Server"), new XElement("faultstring", "LOGIN_8: The authentication is invalid."));
            XNamespace ns = "http://dpd.com/common/service/types/ShipmentService/4.4";
            var result = new XElement("orderResult");
            var labels = new List<string>();
            foreach (XElement order in Body(req).Elements().Where(e => e.Name.LocalName == "order"))
            {
                XElement rec = Find(order, "recipient");
                var resp = new XElement("shipmentResponses", new XElement("identificationNumber", V(order, "identificationNumber")));
                if (V(rec, "zipCode").Length == 0 || V(rec, "city").Length == 0 || V(rec, "country").Length == 0)
                    resp.Add(new XElement("faults", new XElement("faultCode", "COMMON_7"), new XElement("message", "The recipient address is incomplete.")));
                else
                {
                    string no = Store("DPD", "0", 14, new[] { "Empfänger:" }.Concat(new[] { "name1", "name2", "street", "houseNo", "zipCode", "city", "country" }.Select(f => V(rec, f)).Where(v => v.Length > 0))
                        .Concat(new[] { "", "Produkt: " + V(order, "product"), "Depot: " + V(order, "sendingDepot") }).ToArray());
                    labels.Add(no);
                    resp.Add(new XElement("mpsId", "MPS" + no), new XElement("parcelInformation", new XElement("parcelLabelNumber", no)));
                }
                result.Add(resp);
            }
            // Only the first stored parcel's PDF goes into parcellabelsPDF. The real DPD service
            // puts the labels of all parcels in the request into that one document.
            if (labels.Count > 0) result.AddFirst(new XElement("parcellabelsPDF", Convert.ToBase64String(m_shipments[labels[0]].Pdf)));
            return new XElement(ns + "storeOrdersResponse", result);
        }

        // ---------------- ParcelOne (getDateTime; the client calls nothing else) ----------------

        XElement ParcelOne(HttpRequest req)
        {
            XElement env = XDocument.Parse(req.Body).Root;
            if (V(env, "apikey").Length == 0 || Body(req).Name.LocalName != "getDateTime")
                return new XElement(Soap + "Fault", new XElement("faultcode", "s:Client"), new XElement("faultstring", "Missing apikey header or unknown operation."));
            XNamespace ns = "http://tempuri.org/";
            return new XElement(ns + "getDateTimeResponse", new XElement(ns + "getDateTimeResult", System.Xml.XmlConvert.ToString(DateTime.Now, System.Xml.XmlDateTimeSerializationMode.RoundtripKind)));
        }

        // ---------------- Austrian Post shipping service (post.ondot.at) ----------------

        XElement PostAT(HttpRequest req)
        {
            XNamespace ns = "http://post.ondot.at";
            XElement body = Body(req);
            if (body.Name.LocalName == "CancelShipments")
            {
                var results = body.Descendants().Where(e => e.Name.LocalName == "CancelShipmentRow").Select(r =>
                {
                    string no = V(r, "Number");
                    Shipment s = Known("PostAT", no);
                    if (s != null) s.Cancelled = true;
                    return new XElement(ns + "CancelShipmentResult", new XElement(ns + "CancelSuccessful", s != null),
                        new XElement(ns + "ErrorCode", s != null ? "" : "404"), new XElement(ns + "ErrorMessage", s != null ? "" : "Colli code " + no + " unknown."));
                });
                return new XElement(ns + "CancelShipmentsResponse", new XElement(ns + "CancelShipmentsResult", results.ToList()));
            }

            XElement row = Find(body, "row");
            XElement rec = Find(row, "OURecipientAddress");
            XElement snd = Find(row, "OUShipperAddress");
            string errCode = "", errMsg = "";
            if (V(row, "ClientID") == "0" || V(row, "DeliveryServiceThirdPartyID").Length == 0) { errCode = "100"; errMsg = "Client or product is missing."; }
            else if (V(rec, "PostalCode").Length == 0 || V(rec, "City").Length == 0 || V(rec, "Name1").Length == 0) { errCode = "210"; errMsg = "The recipient address is incomplete (name, postal code, city)."; }
            var colli = new XElement(ns + "ImportShipmentResult");
            string pdf = "";
            if (errCode.Length == 0)
            {
                string[] f = { "Name1", "Name2", "AddressLine1", "HouseNumber", "PostalCode", "City", "CountryID" };
                string no = Store("PostAT", "1000", 22, new[] { "Absender:" }.Concat(f.Select(x => V(snd, x)).Where(v => v.Length > 0)).Concat(new[] { "", "Empfänger:" })
                    .Concat(f.Select(x => V(rec, x)).Where(v => v.Length > 0)).Concat(new[] { "", "Produkt: " + V(row, "DeliveryServiceThirdPartyID"), V(row, "ReturnShipment") == "true" ? "RETOURE" : "", V(row, "Reference1"), V(row, "Reference2") }).ToArray());
                pdf = Convert.ToBase64String(m_shipments[no].Pdf);
                XElement c = Find(row, "ColloRow");
                colli.Add(new XElement(ns + "ColloRow", new XElement(ns + "ColloCode", no), new XElement(ns + "Height", V(c, "Height")), new XElement(ns + "Length", V(c, "Length")),
                    new XElement(ns + "Weight", V(c, "Weight")), new XElement(ns + "Width", V(c, "Width"))));
            }
            return new XElement(ns + "ImportShipmentResponse", colli, new XElement(ns + "zplLabelData"), new XElement(ns + "pdfData", pdf),
                new XElement(ns + "shipmentDocuments"), new XElement(ns + "errorCode", errCode), new XElement(ns + "errorMessage", errMsg));
        }
    
        // ---------------- ChannelGuru REST (Amazon Prime labels) ----------------

        static HttpResponse Json(int code, Dictionary<string, object> o) => HttpResponse.Text(code, "application/json", new JavaScriptSerializer().Serialize(o));

        // A user with a password gets a bearer token.
        HttpResponse ChannelGuruToken(HttpRequest req)
        {
            Dictionary<string, object> login = null;
            try { login = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(req.Body); } catch (ArgumentException) { }
            Func<string, string> v = k => login != null && login.ContainsKey(k) && login[k] != null ? login[k].ToString() : "";
            // Any non-empty username and password get a bearer token. Nothing checks them against
            // an account, unlike the real login, which rejects unknown users.
            if (v("username").Length == 0 || v("password").Length == 0)
                return Json(401, new Dictionary<string, object> { { "code", 401 }, { "message", "Invalid credentials." } });
            string token = Guid.NewGuid().ToString("N");
            m_tokens[token] = v("username");
            return Json(200, new Dictionary<string, object> { { "token", token } });
        }

        // The Prime label of an Amazon order: numbered on the first request, the same one after.
        HttpResponse ChannelGuruShipping(HttpRequest req, string order)
        {
            string auth = req.Header("Authorization");
            if (auth == null || !auth.StartsWith("Bearer ") || !m_tokens.ContainsKey(auth.Substring(7).Trim()))
                return Json(401, new Dictionary<string, object> { { "code", 401 }, { "message", "Invalid JWT Token" } });
            order = Uri.UnescapeDataString(order).Trim();
            if (order.Length == 0)
                return Json(404, new Dictionary<string, object> { { "code", 404 }, { "message", "Not Found" } });
            string no = m_primeLabels.GetOrAdd(order, o => Store("AmazonPrime", "", 12, "Amazon Prime", "Bestellung: " + o));
            return Json(200, new Dictionary<string, object> { { "@context", "/api/contexts/AmazonShipping" }, { "@id", "/api/amazon_shippings/" + order },
                { "@type", "AmazonShipping" }, { "orderNumber", order }, { "label", Convert.ToBase64String(m_shipments[no].Pdf) },
                { "trackingNumber", no }, { "referenceId", "REF" + no } });
        }
    }
}
