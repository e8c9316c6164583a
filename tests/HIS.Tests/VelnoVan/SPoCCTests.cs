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
        private static string Token(string strBenutzer, string strPasswort) =>
            System.Convert.ToBase64String(Encoding.UTF8.GetBytes(strBenutzer + ":" + strPasswort)).TrimEnd('=').Replace('+', '-').Replace('/', '_');

        private SPoCCServer Server(string strPasswort)
        {
            SPoCCServer server = new SPoCCServer();
            server.Load(JObject.FromObject(new { users = new Dictionary<string, string> { { "his", "geheim" } } }));
            Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                { "SPoCCBaseURL", server.Url }, { "SPoCCUserToken", Token("his", strPasswort) }, { "SPoCCRetailerID", "4711" } } } });
            Lege(m_strDbf, new[] { "FILIALEN", "FIRMEN", "MANDANT", "PERSONAL", "LIEFERER", "WARGRP", "GROESSEN", "ARTIKEL" });
            Satz("MANDANT", "NUMMER", "01", "NAME", "Haupt", "WAEHRUNG", "EUR", "HAUPTMANDA", "J");
            Satz("FIRMEN", "NUMMER", "001", "NAME1", "Schuh AG", "STRASSE", "Hauptstr. 5", "PLZ", "4020", "ORT", "Linz", "LAND", "AT", "MANDANT", "01", "ILN", "4000000000000");
            Satz("FILIALEN", "NUMMER", "003", "NAME1", "Filiale Wels", "KURZ", "WELS", "STRASSE", "Ring 2", "PLZ", "4600", "ORT", "Wels", "FIRMA", "001", "WAEHRUNG", "EUR", "ILN", "4000000000017", "WORTMANN", true);
            Satz("FILIALEN", "NUMMER", "004", "NAME1", "Lager", "FIRMA", "001");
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

                Assert.Equal(new[] { "0:Schuh AG:Linz", "3:Filiale Wels:Wels" },
                    server.Daten("4711", "storeData").Select(s => (string)s["storeNumber"] + ":" + (string)s["storeName"] + ":" + (string)s["storeCity"]).ToArray());
                Assert.Equal("2", (string)server.Daten("4711", "storeData")[1]["storeHouseNo"]);
                Assert.Equal(new[] { "12:777:4000000000024" },
                    server.Daten("4711", "supplierData").Select(s => (string)s["customerSupplierId"] + ":" + (string)s["customerSupplierEccId"] + ":" + (string)s["customerSupplierGln"]).ToArray());
                Assert.Equal(new[] { "Eva Berger" }, server.Daten("4711", "assistantData").Select(a => (string)a["firstName"] + " " + (string)a["lastName"]).ToArray());
                Assert.Equal(new[] { "1000:Pumps" }, server.Daten("4711", "productGroups").Select(g => (string)g["productGroup"] + ":" + (string)g["productGroupDefinition"]).ToArray());
            }
        }

        [Fact]
        public void AbgelehnterTokenUebertraegtNichts()
        {
            using (SPoCCServer server = Server("falsch"))
            {
                using (AI_SPoCCExport export = new AI_SPoCCExport(true))
                    export.UebertragungStammdaten("");

                Assert.Null(server.Daten("4711", "storeData"));
                Assert.Contains("Uebertragung 2 Filialen: FEHLER", Protokoll());
                Assert.Contains("Unauthorized", Protokoll());
            }
        }
    }
}
