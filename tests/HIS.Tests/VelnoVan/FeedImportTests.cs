/*
 * Feeds partner files of several formats through the importers and checks what arrives, mapping
 * the partner's master data through the OR_* tables of company 007. Two paths are tested. A single
 * importer's ToAI_dorraTorDataExport turns one file into an in-memory AI_dorraTorDataExport.
 * AI_dorraTorExport.ImportXML instead picks up the files in the Pricat folder that HisImport.ini
 * names for company 7, writes articles, stock, shop texts and dealer records, and moves each file
 * to sich, or to sich_Fehler on failure. Marktplatz and Importordner set up the master data and
 * the INI that each ImportXML test needs. NeueArtikel, getBestAll and the table counts then show
 * the result, and repeated imports copy the files back out of sich.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Newtonsoft.Json.Linq;
using HisFeeImport;
using WelbeRen;
using Xunit;
using static HIS.Tests.VelnoVan.VelnoVanTabellen;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The feed importers read a partner's file into the marketplace form (AI_dorraTorDataExport),
    /// mapping its master data through the OR_* tables.
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class FeedImportTests : VelnoVanDaten
    {
        /// <summary>
        /// Lays out only the tables the in-memory conversion reads. For company 007 it maps the
        /// dealer's supplier L1 to supplier 12, which carries a GLN, product group 10 to 1000, the
        /// colour text schwarz to 3 and season 24 to 5.
        /// </summary>
        private void Stammdaten()
        {
            Lege(m_strDbf, new[] { "FILIALEN", "FIRMEN", "MANDANT", "LIEFERER", "WARGRP", "GROESSEN", "OR_LIEF", "OR_WGRP", "OR_FARB", "OR_SAIS", "OR_MAT" });
            Satz("LIEFERER", "NUMMER", 12, "NAME1", "Pumpen GmbH", "ILN", "4000000000024");
            Satz("OR_LIEF", "FIRMA", "007", "H_LIEFNR", "L1", "H_LIEFNAME", "Pumpen", "LIEFNR", "12");
            Satz("OR_WGRP", "FIRMA", "007", "H_WGRPNR", "10", "H_WGRPNAME", "PU / Pumps", "WGRPNR", "1000");
            Satz("OR_FARB", "FIRMA", "007", "H_FARBNAME", "schwarz", "FARBNR", "3");
            Satz("OR_SAIS", "FIRMA", "007", "H_SAISNR", "24", "H_SAISNAME", "Sommer", "SAISNR", "5");
        }

        [Fact]
        public void FeeDateiMitKaputterZeileLiestDieUebrigenZeilen()
        {
            Stammdaten();
            // The fourth line opens a quote that never closes, so that line cannot be read as CSV
            // while the two lines before it can.
            string strDatei = Path.Combine(m_strOrdner, "cyvimex_1.CSV");
            File.WriteAllLines(strDatei, new[]
            {
                "STA_ID;STG_ID;ARTIKELNR;FARBNR;FILIALE;GROESSE;STUECK;VK;LIEFNR;LIEFERANT;WARENGRUPPE;WAR_KURZBEZEICHNUNG;WARENGRUPPENBEZEICHNUNG;SAISON;SAISONBEZEICHNUNG;EANNR;LIEFARTIKELBEZEICHNUNG;INFO1",
                "100;1;A-100;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678901;Pumps schwarz;schwarz",
                "100;2;A-100;schwarz;1;39;1;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678902;Pumps schwarz;schwarz",
                "101;1;\"A-101;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678903;Pumps;schwarz",
            }, Encoding.Default);
            // The mapping value pairs the field FARBBEZEICHNUNG with the feed's INFO1 column.
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", new Dictionary<string, string> {
                { "DORRATOR_FELDERMAPPING_07", "FARBBEZEICHNUNG:INFO1" } } } });

            AI_dorraTorDataExport orData;
            global::HISForm.Tools.AI_WaitForm wait = new global::HISForm.Tools.AI_WaitForm();
            // The importer returns 0 even though one line fails, because it reports that line and
            // goes on with the rest.
            using (AI_FeeImport import = new AI_FeeImport())
                Assert.Equal(0, import.ToAI_dorraTorDataExport(strDatei, "7", Path.Combine(m_strOrdner, "Debug", "fee.txt"), out orData, ref wait));

            Assert.Contains("Fehler in Zeile 4: Falsches CSV-Format", Protokoll());
            // The two good lines are sizes 38 and 39 of A-100 and become one article. Its values
            // are traced through Stammdaten: L1 maps to 12, supplier 12 gives GLN 4000000000024,
            // group 10 maps to 1000, schwarz maps to 3, material is 0 because the feed names none,
            // and season 24 maps to 5.
            Assert.Equal(new[] { "A-100:12:4000000000024:1000:3:0:5" }, orData.Artikeldaten.Artikel.Select(a => a.FabrikArtikelNr + ":" + a.HerstellerNr + ":" +
                a.HerstellerGLN + ":" + a.EASWarengruppenNr + ":" + a.EASFarbeNr + ":" + a.EASMaterial + ":" + a.STDSaison).ToArray());
        }

        /// <summary>
        /// A Renbelor model whose product group (FEDAS 1000) has a WG2CUST row is converted: the
        /// rows of the group are read one after another, not the first one forever.
        /// </summary>
        [Fact]
        public void RenbelorModellMitWG2CUSTZeileWirdKonvertiert()
        {
            Lege(m_strDbf, new[] { "LIEFERER", "WARGRP", "OR_LIEF", "WG2CUST" });
            Satz("LIEFERER", "NUMMER", 12, "NAME1", "Pumpen GmbH", "ILN", "4000000000024");
            Satz("OR_LIEF", "FIRMA", "007", "H_LIEFNR", "L1", "H_LIEFNAME", "Pumpen", "LIEFNR", "12");
            Satz("WARGRP", "NUMMER", "1000", "TEXT", "Pumps");
            // The WG2CUST row ties product group 1000 to the feed's FEDAS number 1000;
            // DORRATOR_FEDAS_07 below is set to 1.
            Satz("WG2CUST", "NUMMER", "1000", "WARGRP", "1000", "ID", "0001", "KEY", "PU");
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", new Dictionary<string, string> { { "DORRATOR_FEDAS_07", "1" } } } });
            string strDatei = Path.Combine(m_strOrdner, "renbelor.xml");
            // One model M1 of brand L1 in colour 3, with a single size 38 and stock 2 in branch 1.
            File.WriteAllText(strDatei, "<Shop Exporttype=\"FULL\"><Model><Modno>M1</Modno><Brnno>L1</Brnno><Moddeno>Pumps</Moddeno><Branddeno>Pumpen</Branddeno>" +
                "<Fedas>1000</Fedas><Color><Colno>3</Colno><Colordeno>3 schwarz</Colordeno><Size><Columnx>01</Columnx><Sizedeno>38</Sizedeno><Ean>4012345678901</Ean>" +
                "<Listprice>40.00</Listprice><Branch><Branchno>1</Branchno><Stockqty>2</Stockqty><Saleprice>89.95</Saleprice></Branch></Size></Color></Model></Shop>");

            AI_dorraTorDataExport orData = null;
            // The -9 start value means a thread that never finishes or never assigns fails the
            // assertion below.
            int iErgebnis = -9;
            // The conversion runs on a background thread so that a loop that keeps reading the
            // same WG2CUST row cannot hang the test run; Join waits at most 30 seconds.
            System.Threading.Thread t = new System.Threading.Thread(() =>
            {
                global::HISForm.Tools.AI_WaitForm wait = null;
                using (global::HisRenbelorImport.AI_RenbelorImport import = new global::HisRenbelorImport.AI_RenbelorImport())
                    iErgebnis = import.ToAI_dorraTorDataExport(strDatei, "7", Path.Combine(m_strOrdner, "Debug", "renbelor.txt"), out orData, ref wait);
            }) { IsBackground = true };
            t.Start();
            bool bFertig = t.Join(30000);
            if (!bFertig) t.Abort();

            // The failure message shows the result code and the log.
            Assert.True(bFertig && iErgebnis == 0, iErgebnis + "\n" + Protokoll());
            // The article number joins the model M1, the brand L1 and the colour 3 with dashes,
            // and the product group comes from the FEDAS mapping.
            Assert.Equal(new[] { "M1-L1-3:4000000000024:1000" }, orData.Artikeldaten.Artikel.Select(a => a.ArtikelNr + ":" + a.HerstellerGLN + ":" + a.EASWarengruppenNr).ToArray());
        }

        /// <summary>
        /// HisImport.ini [DORRATOR] for company 7: import folder imp/ (the feed goes to imp/Pricat)
        /// and the feed type; returns the Pricat folder.
        /// </summary>
        private string Importordner(int iTyp, Dictionary<string, string> weitere = null)
        {
            // The path ends with a slash; the INI value and the returned Pricat folder are built
            // on this string.
            string strImport = Path.Combine(m_strOrdner, "imp") + "/";
            Directory.CreateDirectory(strImport + "Pricat");
            Dictionary<string, string> dorraTor = new Dictionary<string, string> {
                { "DORRATOR_IMPORTVERZEICHNIS_FIRMA_07", strImport }, { "DORRATOR_IMPORTTYP_07", iTyp.ToString() } };
            // Extra keys are added, and a key that is already present is overwritten by the
            // indexer; passing null adds nothing.
            foreach (KeyValuePair<string, string> kv in weitere ?? new Dictionary<string, string>()) dorraTor[kv.Key] = kv.Value;
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", dorraTor } });
            return strImport + "Pricat";
        }

        /// <summary>
        /// stubs/WINSHOW32 of the repository the test runs from.
        /// </summary>
        private static string WinShow32Ordner()
        {
            string d = System.AppDomain.CurrentDomain.BaseDirectory;
            // Climbs from the test's base folder one parent at a time until stubs/WINSHOW32 exists
            // beneath it. The trailing slash is trimmed because GetDirectoryName of a path ending
            // in a slash only drops the slash and would not move up a level.
            while (d != null && !Directory.Exists(Path.Combine(d, "stubs", "WINSHOW32")))
                d = Path.GetDirectoryName(d.TrimEnd('/'));
            return Path.Combine(d, "stubs", "WINSHOW32");
        }

        private static string[] NeueArtikel()
        {
            // Reads every ARTIKEL row as ARTIKEL_NR:LIEF_NR:LIEFERANT:WARGRP and sorts the lines,
            // so the comparison does not depend on the table's order.
            List<string> l = new List<string>();
            using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("ARTIKEL"))
                for (t.HISTop(); !t.eof(); t.HISSkip())
                    l.Add(t.GetTrim("ARTIKEL_NR") + ":" + t.GetTrim("LIEF_NR") + ":" + t.GetInt("LIEFERANT") + ":" + t.GetTrim("WARGRP"));
            return l.OrderBy(x => x).ToArray();
        }

        /// <summary>
        /// The marketplace's data: main client 01, company 1 runs it, company 7 is the dealer whose
        /// branch 1 is our branch 701; supplier 12, product group 1000, sizes 37-39, the catalogues
        /// the feed names and the mappings of the dealer's master data.
        /// </summary>
        private void Marktplatz()
        {
            Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
            Satz("MANDANT", "NUMMER", "01", "NAME", "Haupt", "WAEHRUNG", "EUR", "HAUPTMANDA", "J");
            Satz("FIRMEN", "NUMMER", "001", "NAME1", "Schuh AG", "MANDANT", "01");
            Satz("FIRMEN", "NUMMER", "007", "NAME1", "Händler", "MANDANT", "01");
            Satz("FILIALEN", "NUMMER", "001", "NAME1", "Zentrale", "FIRMA", "001");
            // OR_HDLFIL ties the dealer's branch 001 to branch 701, which is why the stock checks
            // below read branch 701.
            Satz("FILIALEN", "NUMMER", "701", "NAME1", "Händler 1", "FIRMA", "007", "OR_HDLFIL", "001");
            // Size group 5 has three positions, 37, 38 and 39, so getBestAll("701").Take(3) gives
            // the stock of those three sizes in that order.
            Satz("GROESSEN", "GG", 5, "TXT", "Damen", "GR1", "37", "GR2", "38", "GR3", "39", "GGU1", "370", "GGU2", "380", "GGU3", "390");
            Satz("LIEFERER", "NUMMER", 12, "NAME1", "Pumpen GmbH", "ILN", "4000000000024");
            Satz("WARGRP", "NUMMER", "1000", "TEXT", "Pumps");
            // The importer fetches colours, materials and widths by position, number + 1 (AI_Farbe.getObject(3 + 1)).
            string[] farben = { "weiss", "rot", "blau", "schwarz" };
            // The colours get numbers 0 to 3, so schwarz is 3, matching the colour mapping and the
            // EASFarbeNr of the feeds.
            for (int i = 0; i < farben.Length; i++)
                Satz("FARBEN", "NUMMER", i, "TEXT", farben[i]);
            // Material 0 and width 0 match the EASMaterial and STDWeite values of 0 in the
            // dorraTor feed.
            Satz("MATERIAL", "NUMMER", 0, "TEXT", "Leder");
            Satz("WEITEN", "NUMMER", 0, "TEXT", "normal");
            Satz("SAISONS", "NUMMER", 5, "TEXT", "Sommer");
            Satz("OR_LIEF", "FIRMA", "007", "H_LIEFNR", "L1", "H_LIEFNAME", "Pumpen", "LIEFNR", "12");
            Satz("OR_WGRP", "FIRMA", "007", "H_WGRPNR", "10", "H_WGRPNAME", "PU / Pumps", "WGRPNR", "1000");
            Satz("OR_FARB", "FIRMA", "007", "H_FARBNAME", "schwarz", "FARBNR", "3");
            Satz("OR_SAIS", "FIRMA", "007", "H_SAISNR", "24", "H_SAISNAME", "Sommer", "SAISNR", "5");
            // New article numbers: product group (4) and a running number, 11 digits.
            global::TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_GESLEN", 11);
            global::TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_LEN1", 4);
        }

        [Fact]
        public void FeeFeedLegtUeberImportXMLArtikelAn()
        {
            Marktplatz();
            // Import type 3 reads the CSV feed placed below.
            string strPricat = Importordner(3, new Dictionary<string, string> { { "DORRATOR_FELDERMAPPING_07", "FARBBEZEICHNUNG:INFO1" } });
            File.WriteAllLines(Path.Combine(strPricat, "cyvimex_1.CSV"), new[]
            {
                "STA_ID;STG_ID;ARTIKELNR;FARBNR;FILIALE;GROESSE;STUECK;VK;LIEFNR;LIEFERANT;WARENGRUPPE;WAR_KURZBEZEICHNUNG;WARENGRUPPENBEZEICHNUNG;SAISON;SAISONBEZEICHNUNG;EANNR;LIEFARTIKELBEZEICHNUNG;INFO1",
                "100;1;A-100;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678901;Pumps schwarz;schwarz",
                "100;2;A-100;schwarz;1;39;1;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678902;Pumps schwarz;schwarz",
            }, Encoding.Default);

            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0, Protokoll());

            // The one new article gets the first number built from group 1000, with supplier 12
            // and the dealer's article number as LIEF_NR.
            Assert.Equal(new[] { "10000000001:A-100:12:1000" }, NeueArtikel());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.Equal(new[] { 0, 2, 1 }, a.getBestAll("701").Take(3));
        }

        /// <summary>
        /// The dealer's picture goes to the article's picture folder (below the relative N_BILDER),
        /// named by the article number without separators (D200) or by the feed's picture number
        /// (BildNr 4711); the picture converter is the stand-in the global INI names.
        /// </summary>
        [Theory]
        [InlineData("1", "D200_1.JPG")]
        [InlineData("0", "4711_1.JPG")]
        public void DorraTorXMLLegtUeberImportXMLArtikelAn(string strBildnummerGleichArtikelnummer, string strBild)
        {
            Marktplatz();
            // Import type 0 reads the dorraTor XML. The INI flag decides whether the picture is
            // looked up by the dealer's article number with its dashes removed, D-200 becoming
            // D200_1.JPG, or by BildNr, 4711_1.JPG.
            string strPricat = Importordner(0, new Dictionary<string, string> { { "DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER_07", strBildnummerGleichArtikelnummer } });
            Directory.CreateDirectory(Path.Combine(m_strOrdner, "imp", "Bilder"));
            // A four-byte file under imp/Bilder is enough for the picture to be found and copied.
            File.WriteAllBytes(Path.Combine(m_strOrdner, "imp", "Bilder", strBild), new byte[] { 0xFF, 0xD8, 0xFF, 0xD9 });
            // The global INI points the picture converter at the WINSHOW32 in the repository's
            // stubs folder.
            Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> {
                { "WinShow32", Path.Combine(WinShow32Ordner(), "WINSHOW32") } } } });
            // The feed names company 7 and dealer branch 001, the article D-200 with sizes 37 and
            // 38, and stock 3 and 1.
            File.WriteAllText(Path.Combine(strPricat, "orExport_0100_007_20260101120000.xml"), string.Join("\n",
                "<?xml version=\"1.0\"?>",
                "<HISEXPORT>",
                "<dorraTor>0100</dorraTor><Datum>01.01.2026</Datum><Zeit>12:00:00</Zeit><Update>0</Update>",
                "<Shopdaten><OR_Firma>7</OR_Firma><ShopNr>001</ShopNr><ShopFiliale>001</ShopFiliale></Shopdaten>",
                "<GeloeschteArtikel />",
                "<Artikeldaten><Artikel Aktiv=\"1\">",
                "<ArtikelNr>D-200</ArtikelNr><FabrikartikelNr>B-200</FabrikartikelNr><Fabrikbezeichnung>Ballerina</Fabrikbezeichnung><BildNr>4711</BildNr>",
                "<EASWarengruppenNr>1000</EASWarengruppenNr><EASFarbeNr>3</EASFarbeNr><EASMaterial>0</EASMaterial><STDWeite>0</STDWeite><STDSaison>5</STDSaison>",
                "<HerstellerNr>12</HerstellerNr><HerstellerGLN>4000000000024</HerstellerGLN><Mehrwertsteuersatz>19.00</Mehrwertsteuersatz>",
                "<VKPreise>",
                "<VKPreis GrIndex=\"1\" Groesse=\"37\" EAN=\"4012345678911\" Waehrung=\"EUR\" VK1=\"59.95\" VK2=\"0\" VK3=\"0\">59.95</VKPreis>",
                "<VKPreis GrIndex=\"2\" Groesse=\"38\" EAN=\"4012345678912\" Waehrung=\"EUR\" VK1=\"59.95\" VK2=\"0\" VK3=\"0\">59.95</VKPreis>",
                "</VKPreise>",
                "<BestaendeDetails><BestaendeDetail Filiale=\"001\"><Bestand GrIndex=\"1\" EAN=\"4012345678911\">3</Bestand><Bestand GrIndex=\"2\" EAN=\"4012345678912\">1</Bestand></BestaendeDetail></BestaendeDetails>",
                "</Artikel></Artikeldaten>",
                "</HISEXPORT>"));

            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0, Protokoll());

            Assert.True(NeueArtikel().SequenceEqual(new[] { "10000000001:B-200:12:1000" }), string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
            {
                // The stock of 3 for GrIndex 1 (37) and 1 for GrIndex 2 (38) lands on branch 701,
                // and size 39 stays at 0.
                Assert.Equal(new[] { 3, 1, 0 }, a.getBestAll("701").Take(3));
                Assert.True(a.getBild());
                // The picture is stored below m_strDbf in the folder named by the first three
                // characters of the article's internal number, under that number with a .JPG
                // extension.
                Assert.True(File.Exists(Path.Combine(m_strDbf, a.getIArtNr().Substring(0, 3), a.getIArtNr() + ".JPG")));
                // The converter's log must show exactly its two calls for the standard picture and
                // the additional pictures of this article.
                Assert.Equal(new[] { "/STANDARDBILD " + a.getIArtNr(), "/ZUSATZBILDER " + a.getIArtNr() }, File.ReadAllLines(Path.Combine(m_strOrdner, "winshow32.log")));
            }
        }

        [Fact]
        public void FuturaLegtUeberImportXMLArtikelAn()
        {
            Marktplatz();
            // Futura names the season only by its text.
            Satz("OR_SAIS", "FIRMA", "007", "H_SAISNAME", "24", "SAISNR", "5");
            using (global::ShopServers.FuturaServer futura = new global::ShopServers.FuturaServer())
            {
                // The server serves one article A100 with two sizes and their stock; the Changed
                // times are set to now.
                futura.Load(JObject.Parse(@"{ articles: [ { Oid: 'oid-A100', ID: 'A100', Description: 'Pumps',
                    Manufacturer: { ID: 'L1', Description: 'Pumpen' }, ProductGroup: { ID: '10', Description: 'PU / Pumps' }, Season: '24', BasePrice: 89.95,
                    ColorEanPrices: [ { ManufacturerId: '3', ManufacturerDescription: 'schwarz', EanPrices: [
                        { EAN: '4012345678901', Size: '38', BranchPrices: [ { BranchId: '1', Price: 89.95 } ] },
                        { EAN: '4012345678902', Size: '39', BranchPrices: [ { BranchId: '1', Price: 89.95 } ] } ] } ] } ],
                    stocks: [ { ArticleId: 'A100', EAN: '4012345678901', BranchId: '1', Stock: 2, Changed: '" + System.DateTime.Now.ToString("s") + @"' },
                              { ArticleId: 'A100', EAN: '4012345678902', BranchId: '1', Stock: 1, Changed: '" + System.DateTime.Now.ToString("s") + @"' } ] }"));
                // Import type 5 fetches the data from the server's URL; the import runs inside the
                // server's using block so the server is still up while it is called.
                Importordner(5, new Dictionary<string, string> { { "DORRATOR_WEBSERVICEURL_07", futura.Url } });

                using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                    Assert.True(export.ImportXML("7", false, true) >= 0, Protokoll());
            }

            // The article gets supplier 12 through manufacturer L1, and group 1000 through product
            // group 10.
            Assert.True(NeueArtikel().SequenceEqual(new[] { "10000000001:A100:12:1000" }), string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.Equal(new[] { 0, 2, 1 }, a.getBestAll("701").Take(3));
        }

        /// <summary>
        /// P_NAME becomes the short text of the shops that take the dealer's articles (the article's
        /// BEZEICH is the feed's Fabrikbezeichnung, which a catalogue does not carry).
        /// </summary>
        [Fact]
        public void TradebyteKatalogLegtUeberImportXMLArtikelAn()
        {
            Marktplatz();
            // Shop 1 is marked active for export in HisIShop.ini, so the import writes the shop
            // text for it.
            Satz("ISHOP", "ISHOPNR", 1, "NAME1", "Shop");
            Ini(Path.Combine(m_strOrdner, "HisIShop.ini"), new Dictionary<string, Dictionary<string, string>> { { "HISSHOP_001", new Dictionary<string, string> { { "AktivExport", "1" } } } });
            string strPricat = Importordner(7);
            // This rewrites HisImport.ini with the type 7 settings and a TRADEBYTE section.
            // Channel 55 and language de match the P_ACTIVE channel, the price channel and the
            // xml:lang of the texts in the catalogue.
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> {
                { "DORRATOR", new Dictionary<string, string> { { "DORRATOR_IMPORTVERZEICHNIS_FIRMA_07", Path.Combine(m_strOrdner, "imp") + "/" }, { "DORRATOR_IMPORTTYP_07", "7" },
                    { "DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER_07", "1" } } },
                { "TRADEBYTE", new Dictionary<string, string> { { "TRADEBYTE_SUBCHANNEL_XMLCHANNEL", "55" }, { "TRADEBYTE_SUBCHANNEL_XMLLANG", "de" } } } });
            // Builds one ARTICLE element with its EAN, the manufacturer article number T-300,
            // colour tag 3, a size tag and a list price for channel 55.
            System.Func<string, string, string, string> artikel = (strId, strEan, strGroesse) =>
                "<ARTICLE><A_ARTICLE_ID>" + strId + "</A_ARTICLE_ID><A_EAN>" + strEan + "</A_EAN>" +
                "<A_COMPONENTDATA><A_COMPONENT key=\"Fab.Art.Nr.\"><VALUE xml:lang=\"de\">T-300</VALUE></A_COMPONENT></A_COMPONENTDATA>" +
                "<A_TAGS><A_TAG identifier=\"name\" key=\"Farbe\"><VALUE key=\"3\"/></A_TAG><A_TAG identifier=\"name\" key=\"Schuhgrößen\"><VALUE key=\"" + strGroesse + "\"/></A_TAG></A_TAGS>" +
                "<A_PRICEDATA><A_PRICE channel=\"55\"><A_UVP>79.95</A_UVP></A_PRICE></A_PRICEDATA></ARTICLE>";
            // One product, 300, of brand 12 in category 1000 and season 5, with articles 300-38
            // and 300-39. The stock file beside it gives them 4 and 2.
            File.WriteAllText(Path.Combine(strPricat, "TBCAT_20260101120000_FULL.xml"),
                "<TBCATALOG><PRODUCTDATA type=\"full\"><PRODUCT><P_NR>300</P_NR><P_NR_EXTERNAL>TB-300</P_NR_EXTERNAL>" +
                "<P_NAME><VALUE xml:lang=\"de\">Slipper</VALUE></P_NAME><P_BRAND identifier=\"key\" key=\"12\">Pumpen GmbH</P_BRAND>" +
                "<P_ACTIVEDATA><P_ACTIVE channel=\"55\">1</P_ACTIVE></P_ACTIVEDATA>" +
                "<P_CATEGORIES><P_CATEGORY type=\"cyvimex_structure\">0:1000</P_CATEGORY></P_CATEGORIES>" +
                "<P_TAGS><P_TAG key=\"Saisons\"><VALUE key=\"5\"/></P_TAG></P_TAGS>" +
                "<P_VARIANTFIELDS><P_VARIANTFIELD identifier=\"key\" key=\"Größe\">Größe</P_VARIANTFIELD></P_VARIANTFIELDS>" +
                "<ARTICLEDATA>" + artikel("300-38", "4012345678921", "38") + artikel("300-39", "4012345678922", "39") + "</ARTICLEDATA>" +
                "</PRODUCT></PRODUCTDATA></TBCATALOG>");
            File.WriteAllText(Path.Combine(strPricat, "TBSTOCK_20260101120000_FULL.xml"),
                "<TBSTOCK><ARTICLE><A_NR>300-38</A_NR><A_STOCK>4</A_STOCK></ARTICLE><ARTICLE><A_NR>300-39</A_NR><A_STOCK>2</A_STOCK></ARTICLE></TBSTOCK>");

            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0, Protokoll());

            Assert.True(NeueArtikel().SequenceEqual(new[] { "10000000001:T-300:12:1000" }), string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.Equal(new[] { 0, 4, 2 }, a.getBestAll("701").Take(3));
            using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("ISHOPATX"))
            {
                t.HISTop();
                // The first ISHOPATX row must carry P_NAME as its short text.
                Assert.True(!t.eof() && t.GetTrim("KURZTEXT") == "Slipper", Protokoll());
            }
            // The same catalogue again updates the article its EANs name (no second article).
            foreach (string f in Directory.GetFiles(Path.Combine(strPricat, "sich")))
                File.Copy(f, Path.Combine(strPricat, Path.GetFileName(f).Substring(20)));
            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0 && NeueArtikel().SequenceEqual(new[] { "10000000001:T-300:12:1000" }), string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.True(a.getBestAll("701").Take(3).SequenceEqual(new[] { 0, 4, 2 }), Protokoll());
            // Nor does it write the dealer's article and size records a second time.
            Assert.Equal(new[] { 1, 2, 2 }, new[] { "OR_ARTIK", "OR_ARTGR", "OR_ARSKU" }.Select(strTabelle =>
            {
                // Each table is opened, counted with recCount and closed again inside the lambda.
                using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei(strTabelle))
                    return t.recCount();
            }));
        }

        /// <summary>
        /// A Tradebyte catalogue of product 300 (articles 300-38 and 300-39, and 300-37 without any
        /// tags) and the stock file beside it, imported through ImportXML type 7.
        /// </summary>
        private int TradebyteImport(string strBestand)
        {
            Marktplatz();
            string strPricat = Importordner(7);
            // The tag block is passed in, so that 300-37 can be built with none.
            System.Func<string, string, string, string> artikel = (strId, strEan, strTags) =>
                "<ARTICLE><A_ARTICLE_ID>" + strId + "</A_ARTICLE_ID><A_EAN>" + strEan + "</A_EAN>" +
                "<A_COMPONENTDATA><A_COMPONENT key=\"Fab.Art.Nr.\"><VALUE xml:lang=\"de\">T-300</VALUE></A_COMPONENT></A_COMPONENTDATA>" + strTags +
                "<A_PRICEDATA><A_PRICE channel=\"55\"><A_UVP>79.95</A_UVP></A_PRICE></A_PRICEDATA></ARTICLE>";
            System.Func<string, string> tags = strGroesse => "<A_TAGS><A_TAG identifier=\"name\" key=\"Farbe\"><VALUE key=\"3\"/></A_TAG>" +
                "<A_TAG identifier=\"name\" key=\"Schuhgrößen\"><VALUE key=\"" + strGroesse + "\"/></A_TAG></A_TAGS>";
            File.WriteAllText(Path.Combine(strPricat, "TBCAT_20260101120000_FULL.xml"),
                "<TBCATALOG><PRODUCTDATA type=\"full\"><PRODUCT><P_NR>300</P_NR><P_NR_EXTERNAL>TB-300</P_NR_EXTERNAL>" +
                "<P_NAME><VALUE xml:lang=\"de\">Slipper</VALUE></P_NAME><P_BRAND identifier=\"key\" key=\"12\">Pumpen GmbH</P_BRAND>" +
                "<P_ACTIVEDATA><P_ACTIVE channel=\"55\">1</P_ACTIVE></P_ACTIVEDATA>" +
                "<P_CATEGORIES><P_CATEGORY type=\"cyvimex_structure\">0:1000</P_CATEGORY></P_CATEGORIES>" +
                "<P_TAGS><P_TAG key=\"Saisons\"><VALUE key=\"5\"/></P_TAG></P_TAGS>" +
                "<P_VARIANTFIELDS><P_VARIANTFIELD identifier=\"key\" key=\"Größe\">Größe</P_VARIANTFIELD></P_VARIANTFIELDS>" +
                "<ARTICLEDATA>" + artikel("300-37", "4012345678920", "") + artikel("300-38", "4012345678921", tags("38")) + artikel("300-39", "4012345678922", tags("39")) +
                "</ARTICLEDATA></PRODUCT></PRODUCTDATA></TBCATALOG>");
            // The stock file's content comes from the caller, which lets a test pass a file that
            // cannot be parsed.
            File.WriteAllText(Path.Combine(strPricat, "TBSTOCK_20260101120000_FULL.xml"), strBestand);
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> {
                { "DORRATOR", new Dictionary<string, string> { { "DORRATOR_IMPORTVERZEICHNIS_FIRMA_07", Path.Combine(m_strOrdner, "imp") + "/" }, { "DORRATOR_IMPORTTYP_07", "7" },
                    { "DORRATOR_BILDNUMMER_GLEICH_ARTIKELNUMMER_07", "1" } } },
                { "TRADEBYTE", new Dictionary<string, string> { { "TRADEBYTE_SUBCHANNEL_XMLCHANNEL", "55" }, { "TRADEBYTE_SUBCHANNEL_XMLLANG", "de" } } } });
            // Returns ImportXML's result, which is negative on failure.
            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                return export.ImportXML("7", false, false);
        }

        /// <summary>
        /// An article without tags has no colour and is skipped; the product's other articles are
        /// imported with their stock.
        /// </summary>
        [Fact]
        public void TradebyteArtikelOhneTagsWirdUebersprungen()
        {
            // The stock file names only 300-38 and 300-39; 300-37 has no colour tag and must not
            // stop the other two.
            Assert.True(TradebyteImport("<TBSTOCK><ARTICLE><A_NR>300-38</A_NR><A_STOCK>4</A_STOCK></ARTICLE><ARTICLE><A_NR>300-39</A_NR><A_STOCK>2</A_STOCK></ARTICLE></TBSTOCK>") >= 0, Protokoll());
            Assert.True(NeueArtikel().SequenceEqual(new[] { "10000000001:T-300:12:1000" }), string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            // 37 has no stock, 38 has 4 and 39 has 2.
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.Equal(new[] { 0, 4, 2 }, a.getBestAll("701").Take(3));
        }

        /// <summary>
        /// A stock file that cannot be read stops the catalogue: nothing is imported and the file
        /// is kept under sich_Fehler, not backed up as imported.
        /// </summary>
        [Fact]
        public void TradebyteUnlesbareBestandsdateiImportiertNichts()
        {
            // The stock XML breaks off in the middle, so the import must fail with a negative
            // result.
            Assert.True(TradebyteImport("<TBSTOCK><ARTICLE><A_NR>300-38</A_NR>") < 0, Protokoll());
            Assert.True(NeueArtikel().Length == 0, string.Join(",", NeueArtikel()) + "\n" + Protokoll());
            // Exactly one catalogue file must have been moved to sich_Fehler.
            Assert.Single(Directory.GetFiles(Path.Combine(m_strOrdner, "imp", "Pricat", "sich_Fehler"), "*TBCAT_*"));
        }

        /// <summary>
        /// A later import deletes the dealer's size record (OR_ARTGR) of a size the import no longer
        /// names, here 37 (position 01), and keeps the others.
        /// </summary>
        [Fact]
        public void TradebyteZweiterImportLoeschtDieNichtMehrImportierteGroesse()
        {
            Assert.True(TradebyteImport("<TBSTOCK><ARTICLE><A_NR>300-38</A_NR><A_STOCK>4</A_STOCK></ARTICLE></TBSTOCK>") >= 0, Protokoll());
            // After the first import, this adds by hand a size record for position 01, size 37, to
            // the article the import created.
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Satz("OR_ARTGR", "IARTNR", a.getIArtNr(), "FIRMA", "007", "GROESSE", "01", "H_EAN", "4012345678920", "H_GROETXT", "37");
            string strPricat = Path.Combine(m_strOrdner, "imp", "Pricat");
            // Restores the backed-up files from sich to Pricat, as in the catalogue test above, so
            // the second import reads the same catalogue.
            foreach (string f in Directory.GetFiles(Path.Combine(strPricat, "sich")))
                File.Copy(f, Path.Combine(strPricat, Path.GetFileName(f).Substring(20)));
            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0, Protokoll());
            List<string> l = new List<string>();
            // Only rows that are not marked as deleted count; the size 37 record must be gone and
            // 38 and 39 must remain.
            using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("OR_ARTGR"))
                for (t.HISTop(); !t.eof(); t.HISSkip())
                    if (!t.deleted()) l.Add(t.GetTrim("GROESSE"));
            Assert.True(l.OrderBy(x => x).SequenceEqual(new[] { "02", "03" }), string.Join(",", l) + "\n" + Protokoll());
        }

        /// <summary>
        /// A Tradebyte update of article 000001, whose shop 001 has the texts Slipper / Leder alt in
        /// language 00, with the short and long text 00 of the feed, for a supplier whose update
        /// settings for all shops ("000") take the short (strKurz "1") and the long text (strLang
        /// "1"); ISHOPART and ISHOPATX are opened as the import opens them. Returns the texts of
        /// ISHOPATX as IARTNR:SPRACHE:KURZTEXT:LANGTEXT.
        /// </summary>
        private string[] TradebyteShopTexte(string strKurz, string strLang)
        {
            // Starts from fresh tables and the ZweiPumps rows, then gives article 000001 a shop
            // 001 entry and one language 00 text row.
            Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
            ZweiPumps();
            Satz("ISHOPART", "IARTNR", "000001", "ISHOPNR", "001");
            Satz("ISHOPATX", "IARTNR", "000001", "ISHOPNR", "001", "SPRACHE", "00", "KURZTEXT", "Slipper", "LANGTEXT", "Leder alt");
            // The feed's texts, both in language 00: short text Ballerina and long text Leder neu.
            AI_dorraTorArtikel xml = new AI_dorraTorArtikel
            {
                Kurzbeschreibungen = new AI_dorraTorArtikelKurzbeschreibungen { Kurzbeschreibung = new[] { new AI_dorraTorArtikelKurzbeschreibung { Sprache = "00", Text = "Ballerina" } } },
                Beschreibungen = new AI_dorraTorArtikelBeschreibungen { Beschreibung = new[] { new AI_dorraTorArtikelBeschreibung { Sprache = "00", Text = "Leder neu" } } }
            };
            // The settings are keyed by shop "000"; strKurz and strLang are passed as the third
            // and fourth constructor arguments.
            System.Collections.Generic.SortedList<string, AI_dorraTorArtikeldatenUpdate> update = new System.Collections.Generic.SortedList<string, AI_dorraTorArtikeldatenUpdate>
                { { "000", new AI_dorraTorArtikeldatenUpdate("12", "000", strKurz, strLang, "0", "0", "0") } };
            // The private method expects open table objects, so ISHOPART and ISHOPATX are opened
            // and selected here before the call.
            using (global::TaldeVik.DBDatei ishopart = new global::TaldeVik.DBDatei())
            using (global::TaldeVik.DBDatei ishopatx = new global::TaldeVik.DBDatei())
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("000001", true))
            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
            {
                Assert.True(ishopart.OpenDatei("ISHOPART") == 0 && ishopart.select("ISHOPART") == 0 && ishopatx.OpenDatei("ISHOPATX") == 0 && ishopatx.select("ISHOPATX") == 0);
                // ImportXML_UpdateIShopDaten is not public, so it is found by reflection and
                // invoked with the two tables, the article, the feed data, the settings and two
                // strings.
                typeof(AI_dorraTorExport).GetMethod("ImportXML_UpdateIShopDaten", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(export, new object[] { ishopart, ishopatx, a, xml, update, "H-ArtikelNr 300", "" });
                // The tables are closed before the text rows are read back through a new DBDatei.
                ishopart.close();
                ishopatx.close();
            }
            List<string> l = new List<string>();
            using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("ISHOPATX"))
                for (t.HISTop(); !t.eof(); t.HISSkip())
                    l.Add(t.GetTrim("IARTNR") + ":" + t.GetStr("SPRACHE") + ":" + t.GetTrim("KURZTEXT") + ":" + t.GetTrim("LANGTEXT"));
            return l.ToArray();
        }

        /// <summary>
        /// Update settings that take the long text but not the short text update the long text.
        /// </summary>
        [Fact]
        public void TradebyteUpdateSchreibtDenLangtextOhneKurztext()
        {
            // With the short text turned off and the long text turned on, Slipper stays and the
            // long text becomes Leder neu.
            Assert.Equal(new[] { "000001:00:Slipper:Leder neu" }, TradebyteShopTexte("0", "1"));
        }

        /// <summary>
        /// The texts are updated in the feed's language, not in whatever language the text table
        /// stood on.
        /// </summary>
        [Fact]
        public void TradebyteUpdateSchreibtDieTexteInIhrerSprache()
        {
            // With both turned on, the single language 00 row takes both feed texts and no second
            // row appears.
            Assert.Equal(new[] { "000001:00:Ballerina:Leder neu" }, TradebyteShopTexte("1", "1"));
        }

        /// <summary>
        /// A Valviza file with a header but no data rows gives no article: the import keeps it
        /// under sich_Fehler instead of backing it up as imported.
        /// </summary>
        [Fact]
        public void ValvizaDateiOhneDatenzeilenWirdUnterSichFehlerGesichert()
        {
            Marktplatz();
            // Import type 2 reads the CSV file written below, which has only its header line.
            string strPricat = Importordner(2);
            File.WriteAllLines(Path.Combine(strPricat, "eShopExport_1.CSV"), new[] { "Artikel-Nummer;Lieferant-Nummer;Artikel-Löschen" }, Encoding.Default);
            // The result is not checked; only where the file ends up is tested.
            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                export.ImportXML("7", false, false);
            // Exactly one file ending in eShopExport_1.CSV must be in sich_Fehler.
            Assert.True(Directory.GetFiles(Path.Combine(strPricat, "sich_Fehler"), "*eShopExport_1.CSV").Length == 1, Protokoll());
        }
    }
}
