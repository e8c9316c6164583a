// Stand-in of the AI cloud as 011's HisCloud.CloudRequest posts to it: sales and storno reports, ECC access and install info of the customers it was given, on 127.0.0.1.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CloudServer
{
    /// <summary>
    /// Takes the JSON requests of the cloud connector ({sysid, syssubid, syskey, cname, cversion,
    /// service, params}) and answers each service from the customers it was given and the reports
    /// it took: the branches and next IDs of the sales report (moved on by what is reported), the
    /// first ID of the storno window, the ECC access rows, the install-info files. A request with
    /// other system access data or no JSON body is refused with HTTP 401 or 400; an unknown
    /// customer, an unknown service or missing parameters get the cloud's error code.
    /// </summary>
    public class CloudService : IDisposable
    {
        // the cloud's error codes
        public const int KeinFehler = 0, ServiceNichtVorhanden = 2, ParameterNichtVorhanden = 3, ParameterNichtVollstaendig = 4,
            KundeUnbekannt = 23, GlnUnbekannt = 24;
        const int StornoTage = 14, KeineID = 999999999;

        readonly HttpListener m_Listener = new HttpListener();
        readonly string m_SysId, m_SysKey;
        readonly Dictionary<string, JObject> m_Kunden = new Dictionary<string, JObject>();
        readonly List<JObject> m_Umsaetze = new List<JObject>();
        readonly List<JObject> m_InstallInfos = new List<JObject>();
        public readonly string Url;

        public CloudService(int port, string sysid, string syskey)
        {
            m_SysId = sysid;
            m_SysKey = syskey;
            Url = "http://127.0.0.1:" + port + "/api/";
            m_Listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public void Start()
        {
            m_Listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose() => m_Listener.Close();

        /// <summary>
        /// Takes {"kunden": [{"kennung": "8 chars", "filialen": [{"FilialNr", "Verkauf_IDVon",
        /// "Verkauf_DatumVon", "Ruecknahme_IDVon", "Ruecknahme_DatumVon"}], "SendenAnzahlMax",
        /// "TimeOutSekundenMeldung", "ecc": [{"GLN", "FTP_SERVER_URL", ...}]}]}.
        /// </summary>
        public void Load(JObject seed)
        {
            lock (m_Kunden)
                foreach (JObject kunde in seed["kunden"] ?? new JArray())
                    m_Kunden[(string)kunde["kennung"]] = kunde;
        }

        /// <summary>The sales and returns rows reported for a customer (with FilialNr and, once cancelled, Storniert).</summary>
        public List<JObject> Umsaetze(string kennung)
        {
            lock (m_Kunden)
                return m_Umsaetze.Where(u => (string)u["Kunde"] == kennung).Select(u => (JObject)u.DeepClone()).ToList();
        }

        /// <summary>The install-info reports taken: Kunde, Service, ClientName and the files as {name: content}.</summary>
        public List<JObject> InstallInfos()
        {
            lock (m_Kunden)
                return m_InstallInfos.Select(i => (JObject)i.DeepClone()).ToList();
        }

        void Serve()
        {
            while (m_Listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = m_Listener.GetContext(); } catch { return; }
                int status = 200;
                JObject answer;
                try
                {
                    JObject anfrage = ctx.Request.HttpMethod == "POST" && (ctx.Request.ContentType ?? "").StartsWith("application/json")
                        ? JObject.Parse(new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd()) : null;
                    if (anfrage == null)
                    {
                        status = 400;
                        answer = new JObject { ["message"] = "JSON POST expected" };
                    }
                    else if ((string)anfrage["sysid"] != m_SysId || (string)anfrage["syskey"] != m_SysKey)
                    {
                        status = 401;
                        answer = new JObject { ["message"] = "unknown system" };
                    }
                    else
                        lock (m_Kunden)
                            answer = Answer((string)anfrage["service"] ?? "", (string)anfrage["cname"] ?? "", anfrage["params"] as JObject);
                }
                catch (JsonException ex)
                {
                    status = 400;
                    answer = new JObject { ["message"] = ex.Message };
                }
                byte[] bytes = Encoding.UTF8.GetBytes(answer.ToString(Formatting.None));
                try
                {
                    ctx.Response.StatusCode = status;
                    ctx.Response.ContentType = "application/json";
                    ctx.Response.ContentLength64 = bytes.Length;
                    ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    ctx.Response.Close();
                }
                catch (HttpListenerException) { }
            }
        }

        static JObject Fehler(int code, string text) => new JObject { ["errorcode"] = code, ["errortext"] = text };

        JObject Answer(string service, string cname, JObject p)
        {
            bool installInfo = service.StartsWith("installinfo_meldung_");
            if (!service.StartsWith("aiintern_") && !installInfo)
                return Fehler(ServiceNichtVorhanden, "Service \"" + service + "\" nicht vorhanden");
            if (p == null || p["AI_Kundenkennung"] == null)
                return Fehler(ParameterNichtVorhanden, "Parameter fehlen");
            string kennung = (string)p["AI_Kundenkennung"];
            if (kennung != cname)
                return Fehler(ParameterNichtVollstaendig, "cname und AI_Kundenkennung verschieden");
            JObject kunde;
            if (!m_Kunden.TryGetValue(kennung, out kunde))
                return Fehler(KundeUnbekannt, "Angegebene AI-Kundenkennung ist nicht vorhanden");
            switch (service)
            {
                case "aiintern_umsatzmeldung_parameterumsatz":
                    return new JObject
                    {
                        ["errorcode"] = KeinFehler,
                        ["UmsatzParameter"] = new JObject { ["ListeFilialen"] = kunde["filialen"] ?? new JArray(), ["SendenAnzahlMax"] = kunde["SendenAnzahlMax"] ?? 0, ["TimeOutSekundenMeldung"] = kunde["TimeOutSekundenMeldung"] ?? 0 }
                    };
                case "aiintern_umsatzmeldung_meldungumsatz":
                    return MeldungUmsatz(kennung, kunde, p["Umsatz"]?["ListeFilialUmsatz"] as JArray);
                case "aiintern_umsatzmeldung_parameterstorno":
                    return new JObject
                    {
                        ["errorcode"] = KeinFehler,
                        ["StornoParameter"] = new JObject { ["Verkauf_StornoIDVon"] = ErsteID(kennung, "V"), ["Ruecknahme_StornoIDVon"] = ErsteID(kennung, "R"), ["TimeOutSekundenMeldung"] = kunde["TimeOutSekundenMeldung"] ?? 0 }
                    };
                case "aiintern_umsatzmeldung_meldungstorno":
                    return MeldungStorno(kennung, p["Storno"]?["ListeStorno"] as JArray);
                case "aiintern_getecczugang":
                    string gln = ((string)p["GLN"] ?? "").Trim();
                    JArray ecc = kunde["ecc"] as JArray;
                    if (ecc == null || ecc.Count == 0)
                        return Fehler(KundeUnbekannt, "Keine ECC-Zugaenge zur AI-Kundenkennung");
                    JArray liste = new JArray(ecc.Where(z => gln == "" || (string)z["GLN"] == gln));
                    if (liste.Count == 0)
                        return Fehler(GlnUnbekannt, "GLN " + gln + " nicht vorhanden");
                    return new JObject { ["errorcode"] = KeinFehler, ["ListeECCZugangGLN"] = liste };
            }
            if (installInfo)
                return InstallInfo(kennung, service, p);
            return Fehler(ServiceNichtVorhanden, "Service \"" + service + "\" nicht vorhanden");
        }

        JObject MeldungUmsatz(string kennung, JObject kunde, JArray filialUmsaetze)
        {
            if (filialUmsaetze == null || filialUmsaetze.Count == 0)
                return Fehler(ParameterNichtVollstaendig, "Umsatz.ListeFilialUmsatz fehlt");
            int gesamt = 0, insert = 0, update = 0;
            foreach (JObject filialUmsatz in filialUmsaetze)
            {
                string filiale = (string)filialUmsatz["FilialNr"];
                int hoechsteV = 0, hoechsteR = 0;
                foreach (JObject umsatz in filialUmsatz["ListeFilialUmsatz"] ?? new JArray())
                {
                    gesamt++;
                    string typ = (string)umsatz["Typ"];
                    int id = (int)umsatz["ID"];
                    JObject zeile = (JObject)umsatz.DeepClone();
                    zeile["Kunde"] = kennung;
                    zeile["FilialNr"] = filiale;
                    int alt = m_Umsaetze.FindIndex(u => (string)u["Kunde"] == kennung && (string)u["Typ"] == typ && (int)u["ID"] == id);
                    if (alt < 0) { m_Umsaetze.Add(zeile); insert++; }
                    else { m_Umsaetze[alt] = zeile; update++; }
                    if (typ == "V") hoechsteV = Math.Max(hoechsteV, id);
                    if (typ == "R") hoechsteR = Math.Max(hoechsteR, id);
                }
                // the branch's next IDs move on past what it reported
                JObject fil = (kunde["filialen"] as JArray)?.OfType<JObject>().FirstOrDefault(f => (string)f["FilialNr"] == filiale);
                if (fil != null)
                {
                    if (hoechsteV > 0) fil["Verkauf_IDVon"] = Math.Max((int?)fil["Verkauf_IDVon"] ?? 0, hoechsteV + 1);
                    if (hoechsteR > 0) fil["Ruecknahme_IDVon"] = Math.Max((int?)fil["Ruecknahme_IDVon"] ?? 0, hoechsteR + 1);
                }
            }
            return new JObject { ["errorcode"] = KeinFehler, ["AnzahlGesamt"] = gesamt, ["AnzahlInsert"] = insert, ["AnzahlUpdate"] = update };
        }

        /// <summary>The lowest ID of the type reported in the last StornoTage days, else KeineID.</summary>
        int ErsteID(string kennung, string typ)
        {
            DateTime ab = DateTime.Today.AddDays(-StornoTage);
            List<int> ids = m_Umsaetze.Where(u => (string)u["Kunde"] == kennung && (string)u["Typ"] == typ && (DateTime)u["DatumZeit"] >= ab).Select(u => (int)u["ID"]).ToList();
            return ids.Count > 0 ? ids.Min() : KeineID;
        }

        JObject MeldungStorno(string kennung, JArray stornos)
        {
            if (stornos == null)
                return Fehler(ParameterNichtVollstaendig, "Storno.ListeStorno fehlt");
            int gesamt = 0, geloescht = 0;
            foreach (JObject storno in stornos)
            {
                gesamt++;
                JObject zeile = m_Umsaetze.FirstOrDefault(u => (string)u["Kunde"] == kennung && (string)u["Typ"] == (string)storno["Typ"] && (int)u["ID"] == (int)storno["ID"]);
                if (zeile != null)
                {
                    zeile["Storniert"] = true;
                    geloescht++;
                }
            }
            return new JObject { ["errorcode"] = KeinFehler, ["AnzahlGesamt"] = gesamt, ["AnzahlDelete"] = geloescht };
        }

        JObject InstallInfo(string kennung, string service, JObject p)
        {
            JArray dateien = p["Liste_Dateien"] as JArray;
            if (dateien == null || dateien.Count == 0)
                return Fehler(ParameterNichtVollstaendig, "Liste_Dateien fehlt");
            JObject inhalt = new JObject();
            foreach (JObject datei in dateien)
            {
                try { inhalt[(string)datei["Dateiname"]] = Convert.FromBase64String((string)datei["Dateiinhalt_Base64"] ?? ""); }
                catch (FormatException) { return Fehler(ParameterNichtVollstaendig, "Datei " + datei["Dateiname"] + " ist nicht base64"); }
            }
            m_InstallInfos.Add(new JObject { ["Kunde"] = kennung, ["Service"] = service, ["ClientName"] = p["ClientName"], ["Dateien"] = inhalt });
            return new JObject { ["errorcode"] = KeinFehler };
        }
    }
}
