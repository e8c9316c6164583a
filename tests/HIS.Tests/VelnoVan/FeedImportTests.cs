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
    }
}
