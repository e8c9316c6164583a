/*
 * Tests AI_IShopExport for shop 001 on DBF tables the test fills. Shop creates all tables, a
 * "netz" share folder, and a HISSHOP_001 INI section whose defaults each test can override; it
 * then writes two articles and the shop records linking them to branch 001. Export runs
 * ExportIShop in the given mode and returns its result: 1 on success in these tests and 0 when the
 * licence stops the run. Outputs are checked where they land: XML, Sabu CSV and images on the
 * share, the general CSV in the working directory, and calls to a trigger server.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using TaldeVik;
using VelnoVan;
using Xunit;
using static HIS.Tests.VelnoVan.VelnoVanTabellen;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The shop export (AI_IShopExport) on DBF data the test writes: the export file in the working
    /// directory and on the network share the shop's settings name.
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class ShopExportTests : VelnoVanDaten
    {
        /// <summary>
        /// The share folder Shop creates; exports and copied images are expected there.
        /// </summary>
        private string m_strNetz;

        private void Shop(Dictionary<string, string> einstellungen)
        {
            Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
            m_strNetz = Path.Combine(m_strOrdner, "netz");
            Directory.CreateDirectory(m_strNetz);
            // Defaults turn the export and the share transfer on. The loop lets a test replace any
            // default, as the image test does with a NetzPfad ending in "/".
            Dictionary<string, string> shop = new Dictionary<string, string> { { "AktivExport", "1" }, { "AustauschNetz", "1" }, { "NetzPfad", m_strNetz } };
            foreach (KeyValuePair<string, string> kv in einstellungen) shop[kv.Key] = kv.Value;
            Ini(Path.Combine(m_strOrdner, "HisIShop.ini"), new Dictionary<string, Dictionary<string, string>> { { "HISSHOP_001", shop } });
            // With this memory value at 4, the complete export writes product group 10 as "0010".
            DBMem.SetMemInt("SYSTEM.MEM", "P_ISWARGRP", 4);
            ZweiPumps();
            Satz("ISHOP", "ISHOPNR", "001", "FILIALE", "001", "KURZ", "WEB", "NAME1", "Webshop");
            Satz("ISHOPF2S", "ISHOPNR", "001", "FILIALE", "001");
            Satz("ISHOPSPR", "ISHOPNR", "001", "SPRACHE", "00");
            // Both articles are active in shop 001 with product group 10, colour 3 and material 2.
            foreach (string strIArtNr in new[] { "000001", "000002" })
                Satz("ISHOPART", "IARTNR", strIArtNr, "ISHOPNR", "001", "AKTIV", true, "WARGRP", "10", "FARBE", "3", "MATERIAL", "2");
        }

        /// <summary>
        /// The article count and status returned by ref are discarded; only the return value is
        /// checked.
        /// </summary>
        private int Export(int iModus)
        {
            int iArtikel = 0, iStatus = 0;
            using (AI_IShopExport export = new AI_IShopExport(true))
                return export.ExportIShop("001", ref iArtikel, ref iStatus, iModus, "", "", null, false);
        }

        [Fact]
        public void KomplettUndUpdateExportSchreibenDieShopArtikel()
        {
            Shop(new Dictionary<string, string> { { "UpdateArtikel", "1" } });

            // The protocol is the failure message, so a failed run shows why.
            Assert.True(Export(0) == 1, Protokoll());
            string strKomplett = Path.Combine(m_strNetz, "HisExport_001.xml");
            // The first Bestand of each article is 2, the stock of its first size.
            Assert.Equal(new[] { "10000000001:0010:2", "10000000002:0010:2" }, XDocument.Load(strKomplett).Descendants("Artikel").Select(a =>
                (string)a.Element("ArtikelNr") + ":" + (string)a.Element("WarengruppenNr") + ":" + (string)a.Descendants("Bestand").First()).ToArray());

            // Keeps the name change more than a second after the complete export. The update run
            // is expected to list only article 000002.
            System.Threading.Thread.Sleep(1100);
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel())
            {
                Assert.True(a.loadWithIArtNr("000002"));
                Assert.True(a.setBezeich("Pumps Lack", true));
            }
            Assert.Equal(1, Export(1));
            // The update writes a file with a suffix after the shop number. Single requires
            // exactly one such file.
            string strUpdate = Directory.GetFiles(m_strNetz, "HisExport_001_*.xml").Single();
            Assert.Equal(new[] { "10000000002:Pumps Lack" }, XDocument.Load(strUpdate).Descendants("Artikel").Select(a =>
                (string)a.Element("ArtikelNr") + ":" + (string)a.Element("Fabrikbezeichnung")).ToArray());
        }

        /// <summary>
        /// The Renmebex CSV export is guarded by the licensed number of articles; none is licensed
        /// and a key in the global INI does not raise it.
        /// </summary>
        [Fact]
        public void RenmebexCSVExportEndetAnDerLizenz()
        {
            Shop(new Dictionary<string, string> { { "CSV_Renmebex", "1" } });
            // A limit of 100 in the global INI does not lift the licensed count, which stays 0.
            Ini(m_strDbf + "global.ini", new Dictionary<string, Dictionary<string, string>> { { "Einstellungen", new Dictionary<string, string> { { "ISMaxArtikel", "100" } } } });

            Assert.Equal(0, Export(0));

            // 2 articles against a licence of 0 are 2 over.
            Assert.Contains("Die maximale Anzahl ( Lizenz: 0 ) wurde um 2 Artikel überschritten!", Protokoll());
            // No export file is written in any folder below the working directory.
            Assert.Empty(Directory.GetFiles(m_strOrdner, "HisExport_001*", SearchOption.AllDirectories));
        }

        [Fact]
        public void SabuCSVJeFilialGLN()
        {
            // Filialbestaende makes the Sabu CSV carry branch stock, with one file per branch ILN.
            Shop(new Dictionary<string, string> { { "SABU_CSV", "1" }, { "Filialbestaende", "1" } });
            Satz("EAN_CODE", "IARTNR", "000001", "GROESSE", "01", "CODE", "4012345678901");
            Satz("EAN_CODE", "IARTNR", "000001", "GROESSE", "02", "CODE", "4012345678902");
            Satz("EAN_CODE", "IARTNR", "000001", "GROESSE", "03", "CODE", "4012345678903");

            Assert.Equal(1, Export(0));

            // The file name carries branch 001's ILN.
            string strSabu = Directory.GetFiles(m_strNetz, "full_4000000000017_*.csv").Single();
            // Rows come only from sizes with stock: size 01 has 2 and size 02 has 1. Size 03 has
            // an EAN but zero stock and gets no row.
            Assert.Equal(new[] { ";;;;;;;2;;;;;;;;;4012345678901;;;;89.95;;", ";;;;;;;1;;;;;;;;;4012345678902;;;;89.95;;" }, File.ReadAllLines(strSabu));
        }

        /// <summary>
        /// Branches 001 and 002 share one ILN, branch 003 has another: one file per ILN, each with
        /// the stock of its branches.
        /// </summary>
        [Fact]
        public void SabuCSVZweiFilialenMitEinerGLN()
        {
            Shop(new Dictionary<string, string> { { "SABU_CSV", "1" }, { "Filialbestaende", "1" } });
            // Branch 002 shares branch 001's ILN, and branch 003 has its own.
            Satz("FILIALEN", "NUMMER", "002", "NAME1", "Lager", "FIRMA", "001", "ILN", "4000000000017");
            Satz("FILIALEN", "NUMMER", "003", "NAME1", "Filiale", "FIRMA", "001", "ILN", "4000000000031");
            Satz("ISHOPF2S", "ISHOPNR", "001", "FILIALE", "002");
            Satz("ISHOPF2S", "ISHOPNR", "001", "FILIALE", "003");
            // Branch 003 holds 4 pieces of the first size of article 000001.
            Satz("ARTDAT", "IARTNR", "000001", "FILIALE", "003", "BGR1", 4);
            foreach (string strGroesse in new[] { "01", "02", "03" })
                Satz("EAN_CODE", "IARTNR", "000001", "GROESSE", strGroesse, "CODE", "40123456789" + strGroesse);

            Assert.Equal(1, Export(0));

            // The shared ILN's file equals the one-branch case, so branch 002 adds nothing. The
            // other ILN's file holds only branch 003's 4 pieces.
            Assert.Equal(new[] { ";;;;;;;2;;;;;;;;;4012345678901;;;;89.95;;", ";;;;;;;1;;;;;;;;;4012345678902;;;;89.95;;" }, File.ReadAllLines(Directory.GetFiles(m_strNetz, "full_4000000000017_*.csv").Single()));
            Assert.Equal(new[] { ";;;;;;;4;;;;;;;;;4012345678901;;;;89.95;;" }, File.ReadAllLines(Directory.GetFiles(m_strNetz, "full_4000000000031_*.csv").Single()));
        }

        /// <summary>
        /// The mode-0 column reference describes each range-of-coverage count form by the value it
        /// writes.
        /// </summary>
        [Fact]
        public void SpalteninfoDerReichweitenNachIhrenWerten()
        {
            string strModus0 = Path.Combine(m_strOrdner, "Spalten0.csv");
            // Writes the mode-0 and mode-1 column references; only the mode-0 file is checked.
            AI_CSVAllgemein_Spalteninfo.Spalteninfos_CSV(strModus0, Path.Combine(m_strOrdner, "Spalten1.csv"));

            // Read in the system default code page, in which the expected texts with ö and ß are
            // compared.
            string[] zeilen = File.ReadAllLines(strModus0, System.Text.Encoding.Default);
            Assert.StartsWith("reichweiten_reichweite_anz1..n;Artikeldaten / Reichweiten;;Reichweite aller Größen", zeilen.Single(z => z.StartsWith("reichweiten_reichweite_anz1..n;")));
            Assert.StartsWith("reichweiten_reichweite_grindex_anz1..n;Artikeldaten / Reichweiten;;Größenindex aller Größen", zeilen.Single(z => z.StartsWith("reichweiten_reichweite_grindex_anz1..n;")));
        }

        [Fact]
        public void AllgemeinerCSVExportNachSpaltenkonfiguration()
        {
            Shop(new Dictionary<string, string> { { "CSV_Allgemein", "1" } });
            // Four columns: a plain key, a text with one replacement, a price with a parameter,
            // and the stock of sizes 1..n joined by '|'.
            Ini(Path.Combine(m_strOrdner, "HisIShopCSVAllgemein_001.ini"), new Dictionary<string, Dictionary<string, string>> {
                { "Allgemein", new Dictionary<string, string> { { "Modus", "0" }, { "Anzahl", "4" } } },
                { "Spalte1", new Dictionary<string, string> { { "Name", "Nr" }, { "Kennung", "artikelnr" } } },
                { "Spalte2", new Dictionary<string, string> { { "Name", "Text" }, { "Kennung", "fabrikbezeichnung" }, { "ErsetzenAnzahl", "1" }, { "Ersetzen1_Alt", "Pumps" }, { "Ersetzen1_Neu", "Pumpe" } } },
                { "Spalte3", new Dictionary<string, string> { { "Name", "VK" }, { "Kennung", "vkpreise_vkpreis_vk1" }, { "Parameter", "INDEX=1" } } },
                { "Spalte4", new Dictionary<string, string> { { "Name", "Bestand" }, { "Kennung", "bestaende_bestand_1..n|" } } } });

            Assert.Equal(1, Export(0));

            // Trace: "Pumps 1" becomes "Pumpe 1", and the price is written as 89,95 with a comma.
            // The sizes' stock 2, 1 and 0 becomes 2|1|0. Every line, the header included, ends
            // with ';'.
            Assert.Equal(new[] { "Nr;Text;VK;Bestand;", "10000000001;Pumpe 1;89,95;2|1|0;", "10000000002;Pumpe 2;89,95;2|1|0;" },
                File.ReadAllLines(Path.Combine(m_strOrdner, "HisExport_001_Allgemein.csv")).Select(s => s.TrimEnd('\r')).ToArray());
        }

        /// <summary>
        /// A supplier blocked for another shop (ISHOPSPE of shop 002) does not keep shop 001's
        /// articles out of its export.
        /// </summary>
        [Fact]
        public void GesperrteLieferantenNurDesEigenenShops()
        {
            Shop(new Dictionary<string, string>());
            // Shop 001 blocks supplier 99 and shop 002 blocks supplier 12.
            Satz("ISHOPSPE", "ISHOPNR", "001", "LIEFERANT", "99");
            Satz("ISHOPSPE", "ISHOPNR", "002", "LIEFERANT", "12");

            Assert.Equal(1, Export(0));

            Assert.Equal(new[] { "10000000001", "10000000002" }, XDocument.Load(Path.Combine(m_strNetz, "HisExport_001.xml")).Descendants("Artikel")
                .Select(a => (string)a.Element("ArtikelNr")).ToArray());
        }

        /// <summary>
        /// Category 1 with a one-letter resolution suffix loses its category in the renaming mode
        /// and is not padded to two digits: the XML names the file the share receives.
        /// </summary>
        [Fact]
        public void BildDerKategorie1MitAufloesungHeisstInXMLUndFreigabeGleich()
        {
            // The BildKategorien setting selects image categories 1 and 2.
            Shop(new Dictionary<string, string> { { "NetzPfad", Path.Combine(m_strOrdner, "netz") + "/" }, { "BildKategorien", "1,2" } });
            Directory.CreateDirectory(Path.Combine(m_strDbf, "000"));
            // The image lies in the DBF folder's subfolder 000, named with category 1 and the
            // suffix x.
            File.WriteAllText(Path.Combine(m_strDbf, "000", "000001_1_x.jpg"), "jpg");

            Assert.Equal(1, Export(0));

            Assert.Equal(new[] { "000001_x.jpg" }, XDocument.Load(Path.Combine(m_strNetz, "HisExport_001.xml")).Descendants("Bild").Select(b => (string)b).ToArray());
            // Exactly one image is copied to the share, under the same name the XML uses.
            Assert.Equal(new[] { "000001_x.jpg" }, Directory.GetFiles(m_strNetz, "*.jpg").Select(Path.GetFileName).ToArray());
        }

        /// <summary>
        /// The general CSV export with a product group name in two languages and a column key of
        /// two comma-separated parts.
        /// </summary>
        [Fact]
        public void AllgemeinerCSVExportMitZweiSprachenUndMehrteiligerKennung()
        {
            Shop(new Dictionary<string, string> { { "CSV_Allgemein", "1" } });
            Ini(Path.Combine(m_strOrdner, "HisIShopCSVAllgemein_001.ini"), new Dictionary<string, Dictionary<string, string>> {
                { "Allgemein", new Dictionary<string, string> { { "Modus", "0" }, { "Anzahl", "3" } } },
                { "Spalte1", new Dictionary<string, string> { { "Name", "Nr" }, { "Kennung", "artikelnr,warengruppennr" } } },
                { "Spalte2", new Dictionary<string, string> { { "Name", "WG" }, { "Kennung", "warengruppenname" }, { "Parameter", "SPRACHE=00" } } },
                { "Spalte3", new Dictionary<string, string> { { "Name", "WG EN" }, { "Kennung", "warengruppenname" }, { "Parameter", "SPRACHE=01" } } } });

            Assert.Equal(1, Export(0));

            // Both product group name columns stay empty in both languages with this data.
            Assert.Equal(new[] { "Nr;WG;WG EN;", "100000000010010;;;", "100000000020010;;;" },
                File.ReadAllLines(Path.Combine(m_strOrdner, "HisExport_001_Allgemein.csv")).Select(s => s.TrimEnd('\r')).ToArray());
        }

        [Fact]
        public void DorraTorExportAufDieNetzfreigabeRuftDenShopAuf()
        {
            // The trigger server records the path and query of each call it receives.
            using (global::ShopServers.ShopTriggerServer shop = new global::ShopServers.ShopTriggerServer())
            {
                // The trigger URL points at the server with the shop number in the query.
                Shop(new Dictionary<string, string> { { "URLTriggerAktiv", "1" }, { "URLTrigger", shop.Url + "import?shop=001" } });

                int iArtikel = 0, iStatus = 0;
                // A different exporter class with a six-argument ExportIShop, run in mode 0.
                using (WelbeRen.AI_dorraTorExport export = new WelbeRen.AI_dorraTorExport(true))
                    Assert.Equal(1, export.ExportIShop("001", ref iArtikel, ref iStatus, 0, "", ""));

                // Unlike Export, this test reads the article count: 2.
                Assert.Equal(2, iArtikel);
                string strDatei = Directory.GetFiles(m_strNetz, "orExport_*_001_*.xml").Single();
                Assert.Equal(new[] { "10000000001", "10000000002" }, XDocument.Load(strDatei).Descendants("Artikel").Select(a => (string)a.Element("ArtikelNr")).ToArray());
                // The export calls the trigger exactly once, with the configured path and query.
                Assert.Equal(new[] { "/import?shop=001" }, shop.Aufrufe);
            }
        }
    }
}
