using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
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
            string strDatei = Path.Combine(m_strOrdner, "cyvimex_1.CSV");
            File.WriteAllLines(strDatei, new[]
            {
                "STA_ID;STG_ID;ARTIKELNR;FARBNR;FILIALE;GROESSE;STUECK;VK;LIEFNR;LIEFERANT;WARENGRUPPE;WAR_KURZBEZEICHNUNG;WARENGRUPPENBEZEICHNUNG;SAISON;SAISONBEZEICHNUNG;EANNR;LIEFARTIKELBEZEICHNUNG;INFO1",
                "100;1;A-100;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678901;Pumps schwarz;schwarz",
                "100;2;A-100;schwarz;1;39;1;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678902;Pumps schwarz;schwarz",
                "101;1;\"A-101;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678903;Pumps;schwarz",
            }, Encoding.Default);
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", new Dictionary<string, string> {
                { "DORRATOR_FELDERMAPPING_07", "FARBBEZEICHNUNG:INFO1" } } } });

            AI_dorraTorDataExport orData;
            global::HISForm.Tools.AI_WaitForm wait = new global::HISForm.Tools.AI_WaitForm();
            using (AI_FeeImport import = new AI_FeeImport())
                Assert.Equal(0, import.ToAI_dorraTorDataExport(strDatei, "7", Path.Combine(m_strOrdner, "Debug", "fee.txt"), out orData, ref wait));

            Assert.Contains("Fehler in Zeile 4: Falsches CSV-Format", Protokoll());
            Assert.Equal(new[] { "A-100:12:4000000000024:1000:3:0:5" }, orData.Artikeldaten.Artikel.Select(a => a.FabrikArtikelNr + ":" + a.HerstellerNr + ":" +
                a.HerstellerGLN + ":" + a.EASWarengruppenNr + ":" + a.EASFarbeNr + ":" + a.EASMaterial + ":" + a.STDSaison).ToArray());
        }

        /// <summary>
        /// HisImport.ini [DORRATOR] for company 7: import folder imp/ (the feed goes to imp/Pricat)
        /// and the feed type; returns the Pricat folder.
        /// </summary>
        private string Importordner(int iTyp, Dictionary<string, string> weitere = null)
        {
            string strImport = Path.Combine(m_strOrdner, "imp") + "/";
            Directory.CreateDirectory(strImport + "Pricat");
            Dictionary<string, string> dorraTor = new Dictionary<string, string> {
                { "DORRATOR_IMPORTVERZEICHNIS_FIRMA_07", strImport }, { "DORRATOR_IMPORTTYP_07", iTyp.ToString() } };
            foreach (KeyValuePair<string, string> kv in weitere ?? new Dictionary<string, string>()) dorraTor[kv.Key] = kv.Value;
            Ini(m_strDbf + "HisImport.ini", new Dictionary<string, Dictionary<string, string>> { { "DORRATOR", dorraTor } });
            return strImport + "Pricat";
        }

        private static string[] NeueArtikel()
        {
            List<string> l = new List<string>();
            using (global::TaldeVik.DBDatei t = new global::TaldeVik.DBDatei("ARTIKEL"))
                for (t.HISTop(); !t.eof(); t.HISSkip())
                    l.Add(t.GetTrim("ARTIKEL_NR") + ":" + t.GetTrim("LIEF_NR") + ":" + t.GetInt("LIEFERANT") + ":" + t.GetTrim("WARGRP"));
            return l.OrderBy(x => x).ToArray();
        }

        [Fact]
        public void FeeFeedLegtUeberImportXMLArtikelAn()
        {
            Lege(m_strDbf, Felder.Keys.Where(k => k != "DICTIO"));
            // Company 1 runs the marketplace, company 7 is the dealer whose branch 1 is our branch 701.
            Satz("FIRMEN", "NUMMER", "001", "NAME1", "Schuh AG", "MANDANT", "01");
            Satz("FIRMEN", "NUMMER", "007", "NAME1", "Händler", "MANDANT", "01");
            Satz("FILIALEN", "NUMMER", "001", "NAME1", "Zentrale", "FIRMA", "001");
            Satz("FILIALEN", "NUMMER", "701", "NAME1", "Händler 1", "FIRMA", "007", "OR_HDLFIL", "001");
            Satz("GROESSEN", "GG", 5, "TXT", "Damen", "GR1", "37", "GR2", "38", "GR3", "39", "GGU1", "370", "GGU2", "380", "GGU3", "390");
            Satz("LIEFERER", "NUMMER", 12, "NAME1", "Pumpen GmbH", "ILN", "4000000000024");
            Satz("WARGRP", "NUMMER", "1000", "TEXT", "Pumps");
            // The importer looks colours and materials up as number + 1 (AI_Farbe.getObject(3 + 1)).
            Satz("FARBEN", "NUMMER", 4, "TEXT", "schwarz");
            Satz("MATERIAL", "NUMMER", 1, "TEXT", "Leder");
            Satz("SAISON", "NUMMER", 5, "TEXT", "Sommer");
            Satz("OR_LIEF", "FIRMA", "007", "H_LIEFNR", "L1", "H_LIEFNAME", "Pumpen", "LIEFNR", "12");
            Satz("OR_WGRP", "FIRMA", "007", "H_WGRPNR", "10", "H_WGRPNAME", "PU / Pumps", "WGRPNR", "1000");
            Satz("OR_FARB", "FIRMA", "007", "H_FARBNAME", "schwarz", "FARBNR", "3");
            Satz("OR_SAIS", "FIRMA", "007", "H_SAISNR", "24", "H_SAISNAME", "Sommer", "SAISNR", "5");
            // New article numbers: product group (4) and a running number, 11 digits.
            global::TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_GESLEN", 11);
            global::TaldeVik.DBMem.SetMemInt("ARTIKNR.MEM", "A_LEN1", 4);
            string strPricat = Importordner(3, new Dictionary<string, string> { { "DORRATOR_FELDERMAPPING_07", "FARBBEZEICHNUNG:INFO1" } });
            File.WriteAllLines(Path.Combine(strPricat, "cyvimex_1.CSV"), new[]
            {
                "STA_ID;STG_ID;ARTIKELNR;FARBNR;FILIALE;GROESSE;STUECK;VK;LIEFNR;LIEFERANT;WARENGRUPPE;WAR_KURZBEZEICHNUNG;WARENGRUPPENBEZEICHNUNG;SAISON;SAISONBEZEICHNUNG;EANNR;LIEFARTIKELBEZEICHNUNG;INFO1",
                "100;1;A-100;schwarz;1;38;2;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678901;Pumps schwarz;schwarz",
                "100;2;A-100;schwarz;1;39;1;89,95;L1;Pumpen;10;PU;Pumps;24;Sommer;4012345678902;Pumps schwarz;schwarz",
            }, Encoding.Default);

            using (AI_dorraTorExport export = new AI_dorraTorExport(true))
                Assert.True(export.ImportXML("7", false, false) >= 0, Protokoll());

            Assert.Equal(new[] { "10000000001:A-100:12:1000" }, NeueArtikel());
            using (global::MiroRo.Artikel.AI_Artikel a = new global::MiroRo.Artikel.AI_Artikel("10000000001", false))
                Assert.Equal(new[] { 0, 2, 1 }, a.getBestAll("701").Take(3));
        }
    }
}
