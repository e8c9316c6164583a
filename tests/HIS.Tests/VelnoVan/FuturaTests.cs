/*
 * Tests the sales export to the Futura SOAP service. Each test starts a FuturaServer and loads one
 * article into it. SchreibeUmsaetze then writes a sales CSV, the HisImport.ini keys and a FILIALEN
 * table, which together point AI_FuturaImport.sendeUmsaetzeWebservice at that server. The INI keys
 * carry the suffix 07, the firm that the tests select by passing "7". The assertions read back the
 * receipts the server recorded and the files left on disk.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using HisHFuturaImport;
using Newtonsoft.Json.Linq;
using ShopServers;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The Futura partner: sales files sent to its SOAP service (stand-in on 127.0.0.1, TLS).
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class FuturaTests : VelnoVanDaten
    {
        /// <summary>
        /// Builds one article with a single EAN in size 38 and one branch price. A sales line
        /// carrying any other EAN is expected not to arrive as a receipt.
        /// </summary>
        private static JObject Artikel(string strId, string strEAN) => JObject.Parse(@"{ Oid: 'oid-" + strId + "', ID: '" + strId + @"', Description: 'Pumps',
            Manufacturer: { ID: 'M1', Description: 'Lieferant' }, ProductGroup: { ID: '10', Description: '10 Pumps' }, Season: 'FS24', BasePrice: 89.95,
            ColorEanPrices: [ { ManufacturerId: '12', ManufacturerDescription: '12 schwarz', EanPrices: [ { EAN: '" + strEAN + @"', Size: '38',
            BranchPrices: [ { BranchId: '1', Price: 89.95 } ] } ] } ] }");

        /// <summary>
        /// Returns the Umsatz folder so that callers can check which files remain there and which
        /// were moved into its Fehler subfolder.
        /// </summary>
        private string SchreibeUmsaetze(string strUrl, params string[] zeilen)
        {
            string strUmsatz = Path.Combine(m_strOrdner, "Umsatz");
            Directory.CreateDirectory(strUmsatz);
            File.WriteAllLines(Path.Combine(strUmsatz, "umsatz.csv"), zeilen);
            // DORRATOR_KUNDENNRUMSATZ_07 is the value the first test reads back as CustomerId on
            // the receipts.
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", new Dictionary<string, string> {
                { "DORRATOR_ZIELVERZEICHNIS_UMSAETZE_FIRMA_07", strUmsatz + "/" }, { "DORRATOR_KUNDENNRUMSATZ_07", "4711" },
                { "DORRATOR_DATEINAME_UMSAETZE_FIRMA_07", "umsatz.csv" }, { "DORRATOR_WEBSERVICEURL_07", strUrl } } } });
            // Creates branch 001, the value in the fourth field of every sales line these tests
            // write.
            Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("MANDANT", 'C', 3) }, t => t.Put("NUMMER", "001"));
            return strUmsatz;
        }

        [Fact]
        public void UmsaetzeGehenAlsBelegeAnDenWebservice()
        {
            using (FuturaServer futura = new FuturaServer())
            {
                futura.Load(new JObject(new JProperty("articles", new JArray(Artikel("A100", "4012345678901")))));
                SchreibeUmsaetze(futura.Url,
                    "1,X,V,001,005,4012345678901,1,89.95,20240501,1030,0,123",
                    "1,X,R,001,005,4012345678901,1,89.95,20240502,0915,0,124");

                // Returns true here because both lines were accepted.
                Assert.True(AI_FuturaImport.sendeUmsaetzeWebservice("7"));

                XNamespace ns = FuturaServer.Ns;
                // Trace: the V line gives quantity 1 and value 89.95, while the R line gives -1
                // and -89.95, so a return flips both signs. The fifth field "005" arrives as
                // CashId "5".
                Assert.Equal(new[] { "123:5:1:89.95", "124:5:-1:-89.95" }, futura.SalesReceipts.Select(r =>
                    (string)r.Element(ns + "ReceiptNumber") + ":" + (string)r.Element(ns + "CashId") + ":" +
                    (string)r.Descendants(ns + "Quantity").Single() + ":" + (string)r.Descendants(ns + "Value").Single()).ToArray());
                Assert.Equal("4711", (string)futura.SalesReceipts[0].Element(ns + "CustomerId"));
            }
        }

        [Fact]
        public void AbgelehnteUndFehlerhafteUmsaetzeLegenDieDateiUnterFehlerAb()
        {
            using (FuturaServer futura = new FuturaServer())
            {
                futura.Load(new JObject(new JProperty("articles", new JArray(Artikel("A100", "4012345678901")))));
                string strUmsatz = SchreibeUmsaetze(futura.Url,
                    "1,X,V,001,005,4012345678901,1,89.95,20240501,1030,0,123",
                    "1,X,V,001,005,4099999999999,1,49.95,20240501,1031,0,124",
                    "1,X,V,001,,4012345678901,1,89.95,20240501,1032,0,125");

                // The three lines are one valid sale, one with an EAN the server does not know,
                // and one with an empty fifth field. Only the first is sent, so the call reports
                // false.
                Assert.False(AI_FuturaImport.sendeUmsaetzeWebservice("7"));

                Assert.Equal(new[] { "123" }, futura.SalesReceipts.Select(r => (string)r.Element(FuturaServer.Ns + "ReceiptNumber")).ToArray());
                // A failed run moves the sales file out of the Umsatz folder into exactly one file
                // under Fehler.
                Assert.False(File.Exists(Path.Combine(strUmsatz, "umsatz.csv")));
                Assert.Single(Directory.GetFiles(Path.Combine(strUmsatz, "Fehler")));
            }
        }
    }
}
