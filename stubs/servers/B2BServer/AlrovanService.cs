// Stand-in of the supplier's B2B SOAP service (ServicePublic.asmx) as 011's Jalvino client calls it: stock per item over HTTPS on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Linq;
using CarrierServers;

namespace B2BServer
{
    /// <summary>
    /// Answers GetItemAvl (SOAP 1.1) from the logins and items it was given: every size of the
    /// item that the EAN names (the item's own EAN or one of its sizes'), after checking the
    /// LoginControl header. A refused login or an unknown EAN is answered with a MessageID, as
    /// the service reports its errors; a request it cannot read gets a SOAP fault.
    /// </summary>
    public class AlrovanService : IDisposable
    {
        public static readonly XNamespace Ns = "http://b2b.alrovan.de/AlrovanWebService/ServicePublic/";
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";

        readonly HttpServer m_Server;
        readonly List<XElement> m_Logins = new List<XElement>();
        readonly List<XElement> m_Items = new List<XElement>();
        readonly List<string> m_Requests = new List<string>();

        public AlrovanService(int port)
        {
            var cert = new X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "loopback.pfx"), "loopback");
            m_Server = new HttpServer(port, cert, Answer);
        }

        public string Url => "https://127.0.0.1:" + m_Server.Port + "/gaborwebservice/servicepublic.asmx";

        /// <summary>The EANs asked for so far, in order.</summary>
        public List<string> Requests { get { lock (m_Requests) return new List<string>(m_Requests); } }

        /// <summary>
        /// Takes &lt;b2b&gt;&lt;login gln= user= password=/&gt;&lt;item id= ean=&gt;&lt;size ean= size=
        /// onstock= inproduction= date=/&gt;...&lt;/item&gt;&lt;/b2b&gt;.
        /// </summary>
        public void Load(XElement seed)
        {
            lock (m_Items)
            {
                m_Logins.AddRange(seed.Elements("login"));
                m_Items.AddRange(seed.Elements("item"));
            }
        }

        HttpResponse Answer(HttpRequest req)
        {
            XElement body;
            XElement header;
            try
            {
                XDocument doc = XDocument.Parse(req.Body);
                body = doc.Root.Element(Soap + "Body").Elements().First();
                header = doc.Root.Element(Soap + "Header");
            }
            catch (Exception ex)
            {
                return Fault("soap:Client", "No SOAP 1.1 envelope: " + ex.Message);
            }
            string action = (req.Header("SOAPAction") ?? "").Trim('"');
            if (req.Method != "POST" || action != Ns.NamespaceName + body.Name.LocalName || body.Name.Namespace != Ns)
                return Fault("soap:Client", "Server did not recognize the value of HTTP Header SOAPAction: " + action);
            if (body.Name.LocalName != "GetItemAvl")
                return Fault("soap:Server", body.Name.LocalName + " is not offered by this stand-in");

            XElement login = header?.Element(Ns + "LoginControl");
            string ean = (string)body.Element(Ns + "EAN") ?? "";
            lock (m_Requests) m_Requests.Add(ean);
            XElement result = new XElement(Ns + "GetItemAvlResult");
            lock (m_Items)
            {
                bool loginOk = login != null && m_Logins.Any(l => (string)l.Attribute("gln") == (string)login.Element(Ns + "LoginGLN")
                    && (string)l.Attribute("user") == (string)login.Element(Ns + "LoginUserID")
                    && (string)l.Attribute("password") == (string)login.Element(Ns + "LoginPassword"));
                XElement item = m_Items.FirstOrDefault(i => (string)i.Attribute("ean") == ean || i.Elements("size").Any(s => (string)s.Attribute("ean") == ean));
                if (!loginOk)
                    Message(result, "1", "Login failed", "");
                else if (ean == "" || item == null)
                    Message(result, "2", "Item " + ean + " not found", "");
                else
                {
                    Message(result, "", "", (string)item.Attribute("id"));
                    result.Add(new XElement(Ns + "ItemAvls", item.Elements("size").Select(s => new XElement(Ns + "ItemAvl",
                        new XElement(Ns + "EAN", (string)s.Attribute("ean")),
                        new XElement(Ns + "Size", (string)s.Attribute("size")),
                        new XElement(Ns + "OnStock", (int?)s.Attribute("onstock") ?? 0),
                        new XElement(Ns + "InProduction", (int?)s.Attribute("inproduction") ?? 0),
                        new XElement(Ns + "InProductionDate", (string)s.Attribute("date") ?? "")))));
                }
            }
            return Envelope(200, new XElement(Ns + "GetItemAvlResponse", result));
        }

        static void Message(XElement result, string id, string text, string item)
        {
            result.Add(new XElement(Ns + "MessageID", id), new XElement(Ns + "MessageDescription", text), new XElement(Ns + "ItemID", item));
        }

        static HttpResponse Fault(string code, string text) =>
            Envelope(500, new XElement(Soap + "Fault", new XElement("faultcode", code), new XElement("faultstring", text)));

        static HttpResponse Envelope(int status, XElement content) =>
            HttpResponse.Text(status, "text/xml; charset=utf-8", new XDocument(new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "soap", Soap), new XElement(Soap + "Body", content))).ToString(SaveOptions.DisableFormatting));

        public void Dispose() => m_Server.Dispose();
    }
}
