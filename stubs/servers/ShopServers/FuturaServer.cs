// Stand-in for the Futura4ECS e-commerce SOAP service (SOAP 1.1 over TLS on 127.0.0.1): the four operations 019's Futura import calls, over the articles and stock of a seed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Linq;
using CarrierServers;
using Newtonsoft.Json.Linq;

namespace ShopServers
{
    /// <summary>
    /// Keeps articles (with colours, EANs and branch prices) and stock records; GetStocks pages the
    /// stock records changed since a date, GetArticles finds an article by its ID,
    /// FindStockByArticleOid gives an article's stock and SendSalesReceipt books a receipt whose
    /// EANs it knows (else ERROR).
    /// </summary>
    public class FuturaServer : IDisposable
    {
        public static readonly XNamespace Ns = "http://ws.futura4retail.com/Futura4ECS/2019/01/";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        readonly HttpServer m_server;
        readonly object m_lock = new object();
        readonly List<JObject> m_articles = new List<JObject>();
        readonly List<JObject> m_stocks = new List<JObject>();

        /// <summary>The receipts booked, as the request sent them.</summary>
        public readonly List<XElement> SalesReceipts = new List<XElement>();

        public int Port => m_server.Port;
        /// <summary>By the host name the certificate names: Mono checks a server's name only against the host names, not its IP address.</summary>
        public string Url => "https://localhost:" + Port + "/Futura4ECS/ECommerceService.asmx";

        public FuturaServer(int port = 0)
        {
            var cert = new X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loopback.pfx"), "loopback");
            m_server = new HttpServer(port, cert, Route);
        }

        public void Dispose() { m_server.Dispose(); }

        /// <summary>Seed: "articles" (Oid, ID, Description, Manufacturer {ID, Description}, ProductGroup, Season,
        /// BasePrice, ColorEanPrices [{ManufacturerId, ManufacturerDescription, EanPrices [{EAN, Size,
        /// BranchPrices [{BranchId, Price}]}]}]) and "stocks" (ArticleId, EAN, BranchId, Stock, ReservedStock, Changed).</summary>
        public void Load(JObject seed)
        {
            lock (m_lock)
            {
                foreach (JObject a in (seed["articles"] as JArray ?? new JArray()).OfType<JObject>()) m_articles.Add(a);
                foreach (JObject s in (seed["stocks"] as JArray ?? new JArray()).OfType<JObject>()) m_stocks.Add(s);
            }
        }

        HttpResponse Route(HttpRequest req)
        {
            if (req.Method != "POST")
                return HttpResponse.Text(405, "text/plain", "POST only");
            XElement op;
            try { op = XDocument.Parse(req.Body).Root.Element(Soap + "Body").Elements().First(); }
            catch (Exception ex) { return Fault("Client", "Invalid SOAP request: " + ex.Message); }
            XElement request = op.Elements().FirstOrDefault() ?? new XElement(Ns + "request");
            XElement result;
            lock (m_lock)
            {
                switch (op.Name.LocalName)
                {
                    case "GetStocks": result = GetStocks(request); break;
                    case "GetArticles": result = GetArticles(request); break;
                    case "FindStockByArticleOid": result = FindStock(request); break;
                    case "SendSalesReceipt": result = SendSalesReceipt(request); break;
                    default: return Fault("Client", "Unknown operation " + op.Name.LocalName);
                }
            }
            string name = op.Name.LocalName;
            var body = new XElement(Ns + (name + "Response"), new XElement(Ns + (name + "Result"), result.Elements()));
            var env = new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "s", Soap), new XElement(Soap + "Body", body)));
            return HttpResponse.Text(200, "text/xml; charset=utf-8", env.ToString(SaveOptions.DisableFormatting));
        }

        static HttpResponse Fault(string code, string text)
        {
            var env = new XElement(Soap + "Envelope", new XElement(Soap + "Body", new XElement(Soap + "Fault",
                new XElement("faultcode", "s:" + code), new XElement("faultstring", text))));
            return HttpResponse.Text(500, "text/xml; charset=utf-8", env.ToString(SaveOptions.DisableFormatting));
        }

        static string V(XElement e, string name) => (string)e.Element(Ns + name) ?? "";

        static XElement Status(bool ok, string info) =>
            new XElement(Ns + "TaskStatus", new XElement(Ns + "ProcessingStatus", ok ? "OK" : "ERROR"), new XElement(Ns + "TaskDuration", 0), new XElement(Ns + "TaskInfo", info));

        static XElement Iteration(int max, int count, int index, int size) =>
            new XElement(Ns + "IterationStatus", new XElement(Ns + "IterationId", ""), new XElement(Ns + "MaxCount", max), new XElement(Ns + "Count", count),
                new XElement(Ns + "RequestedBlockIndex", index), new XElement(Ns + "RequestedBlockSize", size));

        static string N(JToken t) => Convert.ToDecimal((double)t, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);

        static XElement StockInfo(JObject s) =>
            new XElement(Ns + "StockInfo", new XElement(Ns + "ArticleId", (string)s["ArticleId"]), new XElement(Ns + "EAN", (string)s["EAN"]),
                new XElement(Ns + "BranchId", (string)s["BranchId"]), new XElement(Ns + "Stock", (int)s["Stock"]), new XElement(Ns + "ReservedStock", (int?)s["ReservedStock"] ?? 0));

        static XElement IdDescription(string name, JToken t) =>
            new XElement(Ns + name, new XElement(Ns + "ID", (string)t?["ID"] ?? ""), new XElement(Ns + "Description", (string)t?["Description"] ?? ""));

        static XElement Article(JObject a) =>
            new XElement(Ns + "Article",
                new XElement(Ns + "Oid", (string)a["Oid"]), new XElement(Ns + "ID", (string)a["ID"]), new XElement(Ns + "Description", (string)a["Description"] ?? ""),
                IdDescription("Manufacturer", a["Manufacturer"]), IdDescription("ProductGroup", a["ProductGroup"]),
                new XElement(Ns + "Season", (string)a["Season"] ?? ""), new XElement(Ns + "BasePrice", N(a["BasePrice"])),
                new XElement(Ns + "ColorEanPrices", (a["ColorEanPrices"] as JArray ?? new JArray()).OfType<JObject>().Select(c =>
                    new XElement(Ns + "ColorEanPrices", new XElement(Ns + "ManufacturerId", (string)c["ManufacturerId"] ?? ""),
                        new XElement(Ns + "ManufacturerDescription", (string)c["ManufacturerDescription"] ?? ""),
                        new XElement(Ns + "EanPrices", (c["EanPrices"] as JArray ?? new JArray()).OfType<JObject>().Select(e =>
                            new XElement(Ns + "EanBranchPrices", new XElement(Ns + "EAN", (string)e["EAN"]), new XElement(Ns + "Size", (string)e["Size"]),
                                new XElement(Ns + "BranchPrices", (e["BranchPrices"] as JArray ?? new JArray()).OfType<JObject>().Select(b =>
                                    new XElement(Ns + "BranchPrice", new XElement(Ns + "BranchId", (string)b["BranchId"]), new XElement(Ns + "Price", N(b["Price"]))))))))))));

        XElement GetStocks(XElement req)
        {
            XElement it = req.Element(Ns + "IterationConstraints");
            int index = it == null ? 0 : (int)it.Element(Ns + "BlockIndex");
            int size = it == null ? 0 : (int)it.Element(Ns + "BlockSize");
            DateTime since = DateTime.Parse(V(req, "ChangedSinceDate"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            var changed = m_stocks.Where(s => (DateTime)s["Changed"] >= since).ToList();
            var block = size > 0 ? changed.Skip(index * size).Take(size).ToList() : changed;
            return new XElement("r", Status(true, ""), Iteration(changed.Count, block.Count, index, size), new XElement(Ns + "Stocks", block.Select(StockInfo)));
        }

        XElement GetArticles(XElement req)
        {
            string id = V(req, "ArticleId");
            var found = m_articles.Where(a => (string)a["ID"] == id).ToList();
            return new XElement("r", Status(true, ""), Iteration(found.Count, found.Count, 0, 0), new XElement(Ns + "Articles", found.Select(Article)));
        }

        XElement FindStock(XElement req)
        {
            JObject art = m_articles.FirstOrDefault(a => (string)a["Oid"] == V(req, "ArticleOid"));
            if (art == null)
                return new XElement("r", Status(false, "Unknown article " + V(req, "ArticleOid")), new XElement(Ns + "Stocks"));
            return new XElement("r", Status(true, ""), new XElement(Ns + "Stocks", m_stocks.Where(s => (string)s["ArticleId"] == (string)art["ID"]).Select(StockInfo)));
        }

        XElement SendSalesReceipt(XElement req)
        {
            var eans = new HashSet<string>(m_articles.SelectMany(a => a.SelectTokens("ColorEanPrices[*].EanPrices[*].EAN")).Select(t => (string)t));
            int cash;
            var positions = req.Element(Ns + "SalesReceiptPositions")?.Elements(Ns + "SalesReceiptPosition").ToList() ?? new List<XElement>();
            string error = !int.TryParse(V(req, "CashId"), out cash) ? "Unknown cash " + V(req, "CashId")
                : positions.Count == 0 ? "Receipt without positions"
                : positions.Select(p => V(p, "EAN")).FirstOrDefault(e => !eans.Contains(e)) is string unknown ? "Unknown EAN " + unknown : null;
            if (error != null)
                return new XElement("r", Status(false, error));
            SalesReceipts.Add(req);
            return new XElement("r", Status(true, "Receipt " + V(req, "ReceiptNumber") + " booked"));
        }
    }
}
