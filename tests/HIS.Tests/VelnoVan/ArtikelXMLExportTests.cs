/*
 * Checks the article XML exports against the tables the constructor lays out in the base class's
 * database folder m_strDbf. Each test runs one export and reads the XML it wrote back in. The
 * exports are a filter-file export, one article's collected NortaNor data, a full export sent by
 * FTP, and a full export of one shop's articles into a folder. The XML is read back either with
 * the program's own reader classes or with the Artikel helper, which pairs two child elements of
 * every Artikeldaten node. The xUnit collection attribute keeps these tests from running alongside
 * the other tests of the Arbeitsverzeichnis collection, which use the same working folders.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using TaldeVik;
using BrimeNia;
using HisCydetecExport;
using VelnoVan;
using Xunit;
using static HIS.Tests.TestDaten;
using static HIS.Tests.VelnoVan.VelnoVanTabellen;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The article XML exports (HIS, NortaNor, Zenmevel, Cydetec) on the two pumps.
    /// </summary>
    [Collection("Arbeitsverzeichnis")]
    public class ArtikelXMLExportTests : VelnoVanDaten
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so this runs before each test body. It lays
        /// out every table of Felder except DICTIO, then adds the rows of ZweiPumps, which the
        /// assertions read back as articles 000001 and 000002.
        /// </summary>
        public ArtikelXMLExportTests()
        {
            Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
            ZweiPumps();
        }

        /// <summary>
        /// Loads the file and, for every Artikeldaten element anywhere in it, joins the values of
        /// the two named children with a colon, in document order. For example, WarengruppenNr 1000
        /// and WarengruppenText Pumps give "1000:Pumps". A missing child casts to null and
        /// concatenates as empty, giving ":Pumps".
        /// </summary>
        private static string[] Artikel(string strDatei, string strNummer, string strText)
        {
            return XDocument.Load(strDatei).Descendants("Artikeldaten").Select(a => (string)a.Element(strNummer) + ":" + (string)a.Element(strText)).ToArray();
        }

        [Fact]
        public void HisXMLJeArtikelAusDerFilterdatei()
        {
            string strFilter = Path.Combine(m_strOrdner, "FILTER");
            // The filter table lists two article numbers; ARTNR stays empty. The export must write
            // one XML file per listed article.
            Tabelle(strFilter, new[] { F("IARTNR", 'C', 6), F("ARTNR", 'C', 13) }, d => d.Put("IARTNR", "000001"), d => d.Put("IARTNR", "000002"));

            // The export returns 1 when it succeeds.
            Assert.Equal(1, new AI_VelnoVan().schreibeFilterToXML(strFilter + ".dbf"));

            // Both files land in the XML/000 subfolder under m_strDbf, each named by its six-digit
            // article number.
            AI_HisXMLArtikel artikel = new AI_VelnoVan().getHisXMLArtikel(Path.Combine(m_strDbf, "XML", "000", "000002.xml"));
            Assert.Equal("000002:PUMPS-2:Pumps 2:Pumpen GmbH", artikel.IArtNr + ":" + artikel.FabrikArtikelNr + ":" + artikel.Fabrikbezeichnung + ":" + artikel.HerstellerName);
            Assert.True(File.Exists(Path.Combine(m_strDbf, "XML", "000", "000001.xml")));
        }

        /// <summary>
        /// The CDATA text holder keeps its text through JSON too (default settings).
        /// </summary>
        [Fact]
        public void TextCDataBehaeltDenTextInJson()
        {
            // TextCData lives in the global namespace, hence the global:: qualifier. The ampersand
            // shows that the round trip leaves characters untouched that XML would escape.
            string strJson = Newtonsoft.Json.JsonConvert.SerializeObject(new global::TextCData { MyText = "Pumps & Co" });

            Assert.Equal("Pumps & Co", Newtonsoft.Json.JsonConvert.DeserializeObject<global::TextCData>(strJson).MyText);
        }

        /// <summary>
        /// The article's delivery and order dates are written as year, month, day.
        /// </summary>
        [Fact]
        public void HisXMLDatumAlsJahrMonatTag()
        {
            using (DBDatei t = new DBDatei("ARTIKEL"))
            {
                // The table is first switched to the IARTNR order so that HISSeek can find article
                // 000002 by its number.
                Assert.Equal(DBCode.__r4success, t.select("IARTNR"));
                Assert.Equal(DBCode.__r4success, t.HISSeek("000002"));
                t.Put("LIEFBARAB", "20260315");
                t.Put("BESTBARBIS", "20261231");
                // flush writes the changed dates to the table before the export reads it; the
                // using block then closes the file.
                t.flush();
            }
            string strFilter = Path.Combine(m_strOrdner, "FILTER");
            Tabelle(strFilter, new[] { F("IARTNR", 'C', 6), F("ARTNR", 'C', 13) }, d => d.Put("IARTNR", "000002"));

            Assert.Equal(1, new AI_VelnoVan().schreibeFilterToXML(strFilter + ".dbf"));

            AI_HisXMLArtikel artikel = new AI_VelnoVan().getHisXMLArtikel(Path.Combine(m_strDbf, "XML", "000", "000002.xml"));
            // The dates come out exactly as they were stored, as eight digits in year, month, day
            // order.
            Assert.Equal("20260315:20261231", artikel.Lieferbar_ab_Datum + ":" + artikel.Bestellbar_bis_Datum);
        }

        [Fact]
        public void NortaNorArtikeldatenMitKatalogfiliale()
        {
            string strIni = Path.Combine(m_strOrdner, "HisIShop.ini");
            // Branch 001 serves as both the catalogue branch and the stock branch for the NortaNor
            // export.
            Ini(strIni, new Dictionary<string, Dictionary<string, string>> { { "NORTANOR", new Dictionary<string, string> { { "FILIALE_KATALOG", "001" }, { "FILIALE_BESTAND", "001" } } } });
            AI_NortaNorXMLExport export = new AI_NortaNorXMLExport();
            export.LeseIni(strIni);

            // schreibeFilterToXML asks for the target in a save dialog; the test writes what it
            // collects with the program's serializer classes.
            AI_NortaNorArtikeldaten daten = new AI_NortaNorArtikeldaten();
            // getArtikelDaten fills the passed object and returns 1 for an article that exists.
            Assert.Equal(1, export.getArtikelDaten("000001", ref daten));
            AI_NortaNorArtikeldaten unbekannt = new AI_NortaNorArtikeldaten();
            // Article 000099 is not among the constructor's rows, so the call returns 0.
            Assert.Equal(0, export.getArtikelDaten("000099", ref unbekannt));
            string strDatei = Path.Combine(m_strOrdner, "nortanor.xml");
            using (StreamWriter w = new StreamWriter(strDatei))
                new XmlSerializer(typeof(AI_NortaNorXMLArtikel)).Serialize(w, new AI_NortaNorXMLArtikel { Artikeldaten = new[] { daten } });

            // Reading the file back with the export's own reader must give the one article with
            // its text.
            Assert.Equal(new[] { "000001:Pumps 1" }, export.getNortaNorXMLArtikel(strDatei).Artikeldaten.Select(a => a.IArtNr + ":" + a.Fabrikbezeichnung));
            // The raw XML is checked as well: the product group number and text must appear under
            // these element names.
            Assert.Equal(new[] { "1000:Pumps" }, Artikel(strDatei, "WarengruppenNr", "WarengruppenText"));
        }

        [Fact]
        public void ZenmevelGesamtexportGehtPerFtpHinaus()
        {
            // StarteFtp returns the port of the local FTP server that the INI below points the
            // export at.
            int iPort = StarteFtp();
            string strIni = Path.Combine(m_strOrdner, "HisIShop.ini");
            Ini(strIni, new Dictionary<string, Dictionary<string, string>> { { "ARTIKELGESAMTEXPORT", new Dictionary<string, string> {
                { "FTPArt", "0" }, { "FTPServer", "127.0.0.1" }, { "FTPPort", iPort.ToString() }, { "FTPBenutzer", "anonymous" }, { "FTPPasswort", "his@" },
                { "FTPVerzeichnis", "/upload" }, { "FTPDatenVerzeichnis", "daten" } } } });
            Directory.CreateDirectory(Path.Combine(m_strOrdner, "ftp", "upload", "daten"));
            // Hands the upload folder to the ftp user so that the server can write the export into
            // it; WaitForExit makes sure ownership has changed before the export starts.
            System.Diagnostics.Process.Start("chown", "ftp \"" + Path.Combine(m_strOrdner, "ftp", "upload", "daten") + "\"").WaitForExit();

            // The export reads its FTP settings from the given INI file and returns 1 on success.
            Assert.Equal(1, new AI_ZenmevelXMLExport(true).schreibeGesamteArtikelToXML(strIni));

            string strHochgeladen = Path.Combine(m_strOrdner, "ftp", "upload", "daten", "HisTotal.xml");
            // The uploaded HisTotal.xml must list both articles under their eleven-digit article
            // numbers.
            Assert.Equal(new[] { "10000000001:Pumps 1", "10000000002:Pumps 2" }, Artikel(strHochgeladen, "Artikelnummer", "Fabrikbezeichnung"));
            // No upload.aktiv file may remain in the upload folder once the upload is finished.
            Assert.False(File.Exists(Path.Combine(m_strOrdner, "ftp", "upload", "upload.aktiv")));
            // The export stores a non-empty TimeStamp in the ARTIKELGESAMTEXPORT section of the
            // same INI file.
            Assert.NotEqual("", global::MiroRo.MiroRoNET.GetIni("ARTIKELGESAMTEXPORT", "TimeStamp", "", strIni));
        }

        [Fact]
        public void CydetecGesamtexportDerShopArtikelInsExportverzeichnis()
        {
            // The folder path ends with a slash; the same string goes into Exportverzeichnis01.
            string strExport = Path.Combine(m_strOrdner, "export") + "/";
            Directory.CreateDirectory(strExport);
            string strIni = Path.Combine(m_strOrdner, "HisIShop.ini");
            Ini(strIni, new Dictionary<string, Dictionary<string, string>> { { "ARTIKELGESAMTEXPORT", new Dictionary<string, string> {
                { "FILIALE_KATALOG", "001" }, { "Exportverzeichnis01", strExport } } } });
            Satz("ISHOP", "ISHOPNR", "001", "FILIALE", "001", "KURZ", "WEB", "NAME1", "Webshop");
            // Only article 000002 is listed, and active, in shop 001, so only that article may
            // appear in the export.
            Satz("ISHOPART", "IARTNR", "000002", "ISHOPNR", "001", "AKTIV", true);

            // The export returns 1 on success.
            Assert.Equal(1, new AI_CydetecXMLExport().schreibeGesamteShopArtikelToXML(1, strIni));

            // The file name carries the shop number and a varying tail; Single fails unless
            // exactly one such file exists.
            string strDatei = Directory.GetFiles(strExport, "HisTotal_001_*.xml").Single();
            Assert.Equal(new[] { "000002:10000000002" }, Artikel(strDatei, "IArtNr", "Artikelnummer"));
            // The root element must carry the client number 01.
            Assert.Equal("01", (string)XDocument.Load(strDatei).Root.Element("Mandant"));
        }
    }
}
