/*
 * Tests AI_SPoCCExport against an SPoCCServer that knows a single user "his" with the password
 * "geheim". Each test writes global.ini with the server URL, a token and retailer ID 4711, lays
 * out DBF tables, and runs either the master-data or the article transfer. server.Daten(retailer,
 * kind) returns what the server stored for that kind, and null when nothing arrived. Tests built
 * with the password "falsch" check the refused path: a return of -1, a FEHLER line in the
 * protocol, nothing stored, and an empty SPOCCART table.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using ShopServers;
using VelnoVan.TorveRo;
using Xunit;
using static HIS.Tests.VelnoVan.VelnoVanTabellen;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The SPoCC / ECC 2.0 export through 015's client to the global-stock stand-in on 127.0.0.1.
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class SPoCCTests : VelnoVanDaten
    {
        /// <summary>
        /// Base64 of "user:password" in UTF-8 with the URL-safe alphabet: padding '=' is removed,
        /// '+' becomes '-' and '/' becomes '_'. Example: "his:geheim" is 10 bytes, which gives 16
        /// Base64 characters ending in "==", so 14 characters remain after trimming.
        /// </summary>
        private static string Token(string strBenutzer, string strPasswort) =>
            System.Convert.ToBase64String(Encoding.UTF8.GetBytes(strBenutzer + ":" + strPasswort)).TrimEnd('=').Replace('+', '-').Replace('/', '_');

        /// <summary>
        /// Starts the server and writes the INI with a token for the given password. It then
        /// creates the master-data tables with one record for each kind the first test reads back.
        /// The caller owns and disposes the returned server.
        /// </summary>
        private SPoCCServer Server(string strPasswort)
        {
            SPoCCServer server = new SPoCCServer();
            server.Load(JObject.FromObject(new { users = new Dictionary<string, string> { { "his", "geheim" } } }));
            Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                { "SPoCCBaseURL", server.Url }, { "SPoCCUserToken", Token("his", strPasswort) }, { "SPoCCRetailerID", "4711" } } } });
            Lege(m_strDbf, new[] { "FILIALEN", "FIRMEN", "MANDANT", "PERSONAL", "LIEFERER", "WARGRP", "GROESSEN", "ARTIKEL" });
            Satz("MANDANT", "NUMMER", "01", "NAME", "Haupt", "WAEHRUNG", "EUR", "HAUPTMANDA", "J");
            Satz("FIRMEN", "NUMMER", "001", "NAME1", "Schuh AG", "STRASSE", "Hauptstr. 5", "PLZ", "4020", "ORT", "Linz", "LAND", "AT", "MANDANT", "01", "ILN", "4000000000000");
            // Branch 003 has the WORTMANN flag and branch 004 does not. Only 003 is expected among
            // the exported stores.
            Satz("FILIALEN", "NUMMER", "003", "NAME1", "Filiale Wels", "KURZ", "WELS", "STRASSE", "Ring 2", "PLZ", "4600", "ORT", "Wels", "FIRMA", "001", "WAEHRUNG", "EUR", "ILN", "4000000000017", "WORTMANN", true);
            Satz("FILIALEN", "NUMMER", "004", "NAME1", "Lager", "FIRMA", "001");
            // ECC_LIEFID 777 is sent as customerSupplierEccId, next to the supplier number 12 and
            // its ILN.
            Satz("LIEFERER", "NUMMER", 12, "NAME1", "Pumpen GmbH", "STRASSE", "Weg 1", "ORT", "Graz", "ILN", "4000000000024", "ECC_LIEFID", "777", "WORTMANN", true);
            Satz("PERSONAL", "NUMMER", "0007", "MANDANT", "01", "ANREDE", "Frau", "VORNAME", "Eva", "NACHNAME", "Berger");
            Satz("WARGRP", "NUMMER", "1000", "TEXT", "Pumps");
            Satz("ARTIKEL", "IARTNR", "00000001", "LIEFERANT", "12", "WARGRP", "1000");
            return server;
        }

        [Fact]
        public void StammdatenGehenAnDenServer()
        {
            using (SPoCCServer server = Server("geheim"))
            {
                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    export.UebertragungStammdaten("");

                // The firm record is expected as store 0, followed by branch 003 as store 3.
                // Branch 004 does not appear.
                Assert.Equal(new[] { "0:Schuh AG:Linz", "3:Filiale Wels:Wels" },
                    server.Daten("4711", "storeData").Select(s => (string)s["storeNumber"] + ":" + (string)s["storeName"] + ":" + (string)s["storeCity"]).ToArray());
                // Index 1 is branch 003: its street "Ring 2" yields the house number "2" as a
                // separate field.
                Assert.Equal("2", (string)server.Daten("4711", "storeData")[1]["storeHouseNo"]);
                Assert.Equal(new[] { "12:777:4000000000024" },
                    server.Daten("4711", "supplierData").Select(s => (string)s["customerSupplierId"] + ":" + (string)s["customerSupplierEccId"] + ":" + (string)s["customerSupplierGln"]).ToArray());
                Assert.Equal(new[] { "Eva Berger" }, server.Daten("4711", "assistantData").Select(a => (string)a["firstName"] + " " + (string)a["lastName"]).ToArray());
                Assert.Equal(new[] { "1000:Pumps" }, server.Daten("4711", "productGroups").Select(g => (string)g["productGroup"] + ":" + (string)g["productGroupDefinition"]).ToArray());
            }
        }

        [Fact]
        public void ArtikelBestaendeUndPreiseGehenAnDenServer()
        {
            using (SPoCCServer server = new SPoCCServer())
            {
                server.Load(JObject.FromObject(new { users = new Dictionary<string, string> { { "his", "geheim" } } }));
                Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                    { "SPoCCBaseURL", server.Url }, { "SPoCCUserToken", Token("his", "geheim") }, { "SPoCCRetailerID", "4711" } } } });
                // Creates every table named in Felder except DICTIO. ZweiPumps then fills in two
                // articles.
                Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
                ZweiPumps(true);

                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    Assert.Equal(0, export.Uebertragung_Artikeldaten(false, true, true, true, ""));

                // Each article carries articleId, article number, manufacturer number and the
                // display sizes 37, 38 and 39.
                Assert.Equal(new[] { "1:10000000001:PUMPS-1:37,38,39", "2:10000000002:PUMPS-2:37,38,39" }, server.Daten("4711", "articleData").Select(a => (string)a["articleId"] + ":" + (string)a["artNumber"] + ":"
                    + (string)a["artManufacturerArticleNo"] + ":" + string.Join(",", a["sizes"].Select(g => (string)g["displaySize"]))).ToArray());
                // Prices for both articles arrive in one priceData entry.
                Assert.Equal(new[] { "1", "2" }, server.Daten("4711", "priceData").Single()["pricedata"].Select(p => (string)p["customerArticleId"]).ToArray());
                // Stock goes out as a POST to a globalStock path containing /retailerStock/,
                // separate from the article data.
                Assert.Contains(server.Requests, r => r.StartsWith("POST /globalStock") && r.Contains("/retailerStock/"));
                // SPOCCART records each sent article with a 14-character LASTEXPART timestamp. The
                // list is sorted so the check does not depend on table order.
                using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("SPOCCART"))
                {
                    List<string> l = new List<string>();
                    for (t.HISTop(); !t.eof(); t.HISSkip())
                        l.Add(t.GetTrim("IARTNR") + ":" + t.GetTrim("LASTEXPART").Length);
                    Assert.Equal(new[] { "000001:14", "000002:14" }, l.OrderBy(x => x));
                }
            }
        }

        /// <summary>
        /// A run of prices only moves only the prices' timestamp, so the next update run still
        /// finds the articles' master data and stock changes.
        /// </summary>
        [Fact]
        public void NurPreiseSetzenNurDenPreisZeitstempel()
        {
            using (SPoCCServer server = new SPoCCServer())
            {
                server.Load(JObject.FromObject(new { users = new Dictionary<string, string> { { "his", "geheim" } } }));
                Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                    { "SPoCCBaseURL", server.Url }, { "SPoCCUserToken", Token("his", "geheim") }, { "SPoCCRetailerID", "4711" } } } });
                Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
                ZweiPumps(true);

                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    Assert.Equal(0, export.Uebertragung_Artikeldaten(false, false, false, true, ""));

                AI_SPoCCExport_Settings settings = new AI_SPoCCExport_Settings();
                // Reads the export settings back from the INI to see which timestamps the run
                // wrote.
                AI_SPoCCExport_Settings.leseIni(ref settings, "", "");
                // The article and stock timestamps stay empty, while the price timestamp is set to
                // 14 characters.
                Assert.Equal("", settings.UpdateTimeStamp_Artikeldaten_Artikel);
                Assert.Equal("", settings.UpdateTimeStamp_Artikeldaten_Bestand);
                Assert.Equal(14, settings.UpdateTimeStamp_Artikeldaten_Preis.Length);
            }
        }

        /// <summary>
        /// A refused article transfer is reported and nothing is marked as sent, so the next update
        /// run sends the articles again.
        /// </summary>
        [Fact]
        public void AbgelehnteArtikelBleibenUngesendet()
        {
            using (SPoCCServer server = new SPoCCServer())
            {
                server.Load(JObject.FromObject(new { users = new Dictionary<string, string> { { "his", "geheim" } } }));
                // The token is built with the wrong password, so the server refuses the transfer.
                Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                    { "SPoCCBaseURL", server.Url }, { "SPoCCUserToken", Token("his", "falsch") }, { "SPoCCRetailerID", "4711" } } } });
                Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
                ZweiPumps(true);

                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    Assert.Equal(-1, export.Uebertragung_Artikeldaten(false, true, true, true, ""));

                Assert.Null(server.Daten("4711", "articleData"));
                // The protocol line names the count of articles, 2, that failed.
                Assert.Contains("Uebertragung 2 Artikel-Stammdaten: FEHLER", Protokoll());
                using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("SPOCCART"))
                {
                    // SPOCCART stays empty, so no article counts as sent.
                    t.HISTop();
                    Assert.True(t.eof());
                }
            }
        }

        [Fact]
        public void AbgelehnterTokenUebertraegtNichts()
        {
            using (SPoCCServer server = Server("falsch"))
            {
                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    Assert.Equal(-1, export.UebertragungStammdaten(""));

                Assert.Null(server.Daten("4711", "storeData"));
                // The protocol carries both the FEHLER line for the branches and the server's
                // Unauthorized reply.
                Assert.Contains("Uebertragung 2 Filialen: FEHLER", Protokoll());
                Assert.Contains("Unauthorized", Protokoll());
            }
        }
    }
}
