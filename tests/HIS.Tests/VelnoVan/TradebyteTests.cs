/*
 * Tests for the Tradebyte import: each test loads a local TradebyteServer with credentials,
 * products and stock, points HisImport.ini at it through Import, and calls
 * AI_TradebyteImport.downloadDataXML. They then check the XML files written into the Pricat folder
 * and the HisImport_TimeStamp.ini next to it. The call order matters for the delta case, where the
 * later call fetches only products changed after the given value.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using HisTradebyteImport;
using Newtonsoft.Json.Linq;
using ShopServers;
using Xunit;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The Tradebyte partner: catalogue and stock downloaded from its REST interface (stand-in on 127.0.0.1).
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class TradebyteTests : VelnoVanDaten
    {
        /// <summary>
        /// The second product is made by replacing 4711 with 4712, which changes its P_NR, external
        /// number and article ID (4712-38) together.
        /// </summary>
        private const string Produkt = @"<PRODUCT><P_NR>4711</P_NR><P_NR_EXTERNAL>P-4711</P_NR_EXTERNAL><P_NAME><VALUE xml:lang=""de"">Pumps</VALUE></P_NAME>
            <ARTICLEDATA><ARTICLE><A_ARTICLE_ID>4711-38</A_ARTICLE_ID><A_EAN>4012345678901</A_EAN></ARTICLE></ARTICLEDATA></PRODUCT>";

        /// <summary>
        /// Writes the INI the import reads: the TRADEBYTE section carries the server URL and
        /// credentials, and the DORRATOR section maps firm 07 to supplier 99 and the import folder.
        /// The Pricat folder is created up front so that Directory.GetFiles on it cannot throw even
        /// when nothing is downloaded.
        /// </summary>
        private string Import(TradebyteServer tb)
        {
            string strImport = Path.Combine(m_strOrdner, "import");
            Directory.CreateDirectory(Path.Combine(strImport, "Pricat"));
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> {
                { "TRADEBYTE", new Dictionary<string, string> { { "TRADEBYTE_SERVER", tb.Url }, { "TRADEBYTE_USERNAME", "his" }, { "TRADEBYTE_PASSWORD", "geheim" },
                    { "TRADEBYTE_ACCOUNTNR", "1234" }, { "TRADEBYTE_CHANNELID", "55" }, { "TRADEBYTE_SUBCHANNELID", "1" } } },
                { "DORRATOR", new Dictionary<string, string> { { "TRADEBYTE_SUPPLIERID_07", "99" }, { "DORRATOR_IMPORTVERZEICHNIS_FIRMA_07", strImport } } } });
            return Path.Combine(strImport, "Pricat");
        }

        [Fact]
        public void KatalogUndBestandWerdenGeladenUndDerZeitstempelGemerkt()
        {
            using (TradebyteServer tb = new TradebyteServer())
            {
                tb.Load(JObject.FromObject(new
                {
                    user = "his", password = "geheim", account = "1234", supplier = "99", channel = "55",
                    products = new[] { new { changed = 100L, xml = Produkt }, new { changed = 300L, xml = Produkt.Replace("4711", "4712") } },
                    stock = new[] { new { changed = 100L, a_nr = "4711-38", stock = 3 } }
                }));
                string strPricat = Import(tb);
                System.DateTime dt = new System.DateTime(2024, 5, 1, 10, 0, 0);

                // With 0 a full catalogue is written, named with dt as
                // TBCAT_20240501100000_FULL.xml. The false call writes the stock file, and the 200
                // call writes a delta named with dt plus one hour.
                Assert.Equal(0, AI_TradebyteImport.downloadDataXML(true, 0, dt, "7", ""));
                Assert.Equal(0, AI_TradebyteImport.downloadDataXML(false, 0, dt, "7", ""));
                Assert.Equal(0, AI_TradebyteImport.downloadDataXML(true, 200, dt.AddHours(1), "7", ""));

                TBCATALOG full = (TBCATALOG)new XmlSerializer(typeof(TBCATALOG)).Deserialize(File.OpenRead(Path.Combine(strPricat, "TBCAT_20240501100000_FULL.xml")));
                Assert.Equal(new[] { "4711", "4712" }, ((PRODUCTDATA)full.Item).PRODUCT.Select(p => p.P_NR).ToArray());
                Assert.Equal("4711-38", ((PRODUCTDATA)full.Item).PRODUCT[0].Items.OfType<ARTICLEDATA>().Single().ARTICLE[0].Item);
                TBCATALOG delta = (TBCATALOG)new XmlSerializer(typeof(TBCATALOG)).Deserialize(File.OpenRead(Path.Combine(strPricat, "TBCAT_20240501110000_DELTA.xml")));
                Assert.Equal(PRODUCTDATAType.delta, ((PRODUCTDATA)delta.Item).type);
                // Only 4712 (changed 300) is newer than 200, so 4711 (changed 100) is left out of
                // the delta.
                Assert.Equal(new[] { "4712" }, ((PRODUCTDATA)delta.Item).PRODUCT.Select(p => p.P_NR).ToArray());
                Assert.True(File.Exists(Path.Combine(strPricat, "TBSTOCK_20240501100000_FULL.xml")));
                string strStempel = File.ReadAllText(m_strDbf + "HisImport_TimeStamp.ini");
                // Firm "7" is recorded under the section FIRMA_07.
                Assert.Contains("[FIRMA_07]", strStempel);
                Assert.Contains("DOWNLOAD_TBCAT_DELTA=", strStempel);
            }
        }

        [Fact]
        public void FalschesPasswortSpeichertNichts()
        {
            using (TradebyteServer tb = new TradebyteServer())
            {
                // The server expects "anders", but Import writes "geheim", so every request is
                // refused.
                tb.Load(JObject.FromObject(new { user = "his", password = "anders", account = "1234", supplier = "99", channel = "55",
                    products = new[] { new { changed = 100L, xml = Produkt } } }));
                string strPricat = Import(tb);

                // The result is still 0, so the failure shows only in the missing files below.
                Assert.Equal(0, AI_TradebyteImport.downloadDataXML(true, 0, new System.DateTime(2024, 5, 1), "7", ""));

                Assert.Empty(Directory.GetFiles(strPricat));
                Assert.False(File.Exists(m_strDbf + "HisImport_TimeStamp.ini"));
            }
        }
    }
}
