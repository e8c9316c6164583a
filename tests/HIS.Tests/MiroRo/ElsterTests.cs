/*
 * Builds the dBase data of one company with one branch and two tills, then checks that
 * AI_ELSTER_ExportXML turns it into a single §146a notification XML. A second test checks that a
 * switched-off HTML mail setting survives writing and rereading ELSTER.ini. The base constructor
 * registers index tags on the till tables, and the constructor then fills the company, legal-form,
 * branch, till, till-device and TSE tables. Till 01 has a TSE and till 02 has none, which the
 * assertions use to show that the BSI ID appears only for the first.
 */
using System.IO;
using System.Linq;
using System.Xml.Linq;
using MiroRo.ELSTER;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The §146a notification XML of a company, its branch and its tills.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ElsterTests : JobDaten
	{
		/// <summary>
		/// Each Tag gives table, tag name and key expression, so till, device and TSE rows can be
		/// found per till and start date.
		/// </summary>
		public ElsterTests() : base(Tag("FILSTAT", "FILSTAT", "KASSE"), Tag("DSHKASAM", "DSHKASAD", "KASSE+Z_NR_DATUM"),
			Tag("DSHTSSAM", "DSHTSSAD", "KASSE+BON_ID_DAT"))
		{
			// RECHTSFORM 120 matches the one RECHTSFO record, and the XML is expected to carry the
			// number 120.
			Tab("FIRMEN", new[] { F("NUMMER", 'C', 2), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("PLZ", 'C', 5), F("ORT", 'C', 30),
				F("LAND", 'C', 3), F("ELST_STNR", 'C', 20), F("NAT_PERSON", 'L', 1), F("RECHTSFORM", 'N', 3) },
				t => { t.Put("NUMMER", "01"); t.Put("NAME1", "Schuhhaus Berg"); t.Put("STRASSE", "Marktplatz 12a"); t.Put("PLZ", "80331");
					t.Put("ORT", "München"); t.Put("LAND", "DE"); t.Put("ELST_STNR", "9181081508155"); t.Put("RECHTSFORM", 120); });
			Tab("RECHTSFO", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 60) }, t => { t.Put("NUMMER", 120); t.Put("TEXT", "Einzelhandel GmbH"); });
			// The branch's STRASSE holds street and house number in one field; the export is
			// expected to split it at the space into Kaufingerstr. and 3.
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("PLZ", 'C', 5), F("ORT", 'C', 30), F("LAND", 'C', 3), F("FIRMA", 'C', 2) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Innenstadt"); t.Put("STRASSE", "Kaufingerstr. 3"); t.Put("PLZ", "80331"); t.Put("ORT", "München"); t.Put("FIRMA", "01"); });
			// Dates are stored as yyyyMMdd text. Till 02 leaves TSEID and TSE_SERNR empty.
			Tab("FILSTAT", new[] { F("KASSE", 'C', 2), F("FILIALE", 'C', 3), F("NAME", 'C', 30), F("UEB_ART", 'C', 1), F("ANSCHAFFDT", 'C', 8),
				F("INBETR_DAT", 'C', 8), F("TSEID", 'N', 4), F("TSE_SERNR", 'C', 90) },
				t => { t.Put("KASSE", "01"); t.Put("FILIALE", "001"); t.Put("NAME", "Kasse 1"); t.Put("UEB_ART", "I"); t.Put("ANSCHAFFDT", "20230102"); t.Put("INBETR_DAT", "20230105"); t.Put("TSEID", 1); t.Put("TSE_SERNR", "c2VyaWFsMQ=="); },
				t => { t.Put("KASSE", "02"); t.Put("FILIALE", "001"); t.Put("NAME", "Kasse 2"); t.Put("UEB_ART", "I"); t.Put("ANSCHAFFDT", "20230301"); t.Put("INBETR_DAT", "20230302"); });
			Tab("DSHKASAM", new[] { F("KASSE", 'C', 2), F("Z_NR_AB", 'C', 8), F("Z_NR_DATUM", 'C', 8), F("SERIENNR", 'C', 30), F("BRAND", 'C', 30), F("MODELL", 'C', 30) },
				t => { t.Put("KASSE", "01"); t.Put("Z_NR_AB", "1"); t.Put("Z_NR_DATUM", "20230105"); t.Put("SERIENNR", "SN-0001"); t.Put("BRAND", "Kassenbau"); t.Put("MODELL", "K100"); },
				t => { t.Put("KASSE", "02"); t.Put("Z_NR_AB", "1"); t.Put("Z_NR_DATUM", "20230302"); t.Put("SERIENNR", "SN-0002"); t.Put("BRAND", "Kassenbau"); t.Put("MODELL", "K200"); });
			// Only till 01 has a TSE row. Its ZERTID_BSI holds the full certificate id, and the
			// XML is expected to carry only 0456-2021, the part after BSI-K-TR-.
			Tab("DSHTSSAM", new[] { F("KASSE", 'C', 2), F("BON_ID_AB", 'C', 20), F("BON_ID_DAT", 'C', 8), F("SERIAL", 'C', 90), F("SERIAL_OCT", 'C', 90), F("ZERTID_BSI", 'C', 30), F("TSE_ID", 'C', 10) },
				t => { t.Put("KASSE", "01"); t.Put("BON_ID_AB", "1/000001"); t.Put("BON_ID_DAT", "20230105"); t.Put("SERIAL", "c2VyaWFsMQ=="); t.Put("SERIAL_OCT", "73657269616c31"); t.Put("ZERTID_BSI", "BSI-K-TR-0456-2021"); t.Put("TSE_ID", "1"); });
		}

		[Fact]
		public void MeldungEinerFirmaMitZweiKassenWirdAlsXmlGeschrieben()
		{
			AI_ELSTER_ExportXML.ExportSettings settings = new AI_ELSTER_ExportXML.ExportSettings { AutoModus = true };
			AI_ELSTER_ExportXML export = new AI_ELSTER_ExportXML(ref settings);

			// One company and branch entry is expected, and its error flag stays false.
			Assert.Equal(1, export.erzeugeListenFirma_Filiale_Aufzeichnung146a(true));
			Assert.False(export.ListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN);
			string strExportID, strPfad4ID;
			// Returns the number of files written and hands back the export id and the folder the
			// files went to.
			Assert.Equal(1, export.erzeugeXMLDateien(Path.Combine(Ordner, "export"), out strExportID, out strPfad4ID));

			string strDatei = Directory.GetFiles(strPfad4ID, "*.xml").Single();
			// The file name joins the export id, the tax number, the branch and both tills.
			Assert.Equal("ELSTER_" + strExportID + "_EStNr_9181081508155_Fil_001_Kas_01_02.xml", Path.GetFileName(strDatei));
			XNamespace ns = "http://finkonsens.de/elster/elsternachricht/aufzeichnung146a/v1";
			XElement a = XDocument.Load(strDatei).Root.Element(ns + "Aufzeichnung146a");
			Assert.Equal("9181081508155", (string)a.Element(ns + "StNr"));
			XElement nnp = a.Element(ns + "AllgAngaben").Element(ns + "NichtNatuerlichePerson");
			Assert.Equal("Schuhhaus Berg", (string)nnp.Element(ns + "Firmenname"));
			Assert.Equal("120", (string)nnp.Element(ns + "Rechtsform"));
			XElement bs = a.Element(ns + "AngabenZuBetriebsstaette");
			Assert.Equal("Kaufingerstr.", (string)bs.Element(ns + "Adresse").Element(ns + "Strasse"));
			Assert.Equal("3", (string)bs.Element(ns + "Adresse").Element(ns + "Hausnummer"));
			XElement[] kassen = a.Elements(ns + "AngabenAufzeichnungssystem").ToArray();
			Assert.Equal(new[] { "SN-0001", "SN-0002" }, kassen.Select(k => (string)k.Element(ns + "SeriennummerAS")));
			// The yyyyMMdd value of INBETR_DAT is written as dd.MM.yyyy.
			Assert.Equal("05.01.2023", (string)kassen[0].Element(ns + "InbetriebnahmeAS"));
			Assert.Equal("0456-2021", (string)kassen[0].Element(ns + "BSIID"));
			// The till without a TSE gets no BSIID element at all, not an empty one.
			Assert.Null(kassen[1].Element(ns + "BSIID"));
			// No element whose name starts with HIS_ may remain inside the till sections.
			Assert.Empty(kassen.SelectMany(k => k.Elements()).Where(e => e.Name.LocalName.StartsWith("HIS_")));
		}

		[Fact]
		public void AbgeschalteteHtmlMailBleibtNachDemSpeichernAus()
		{
			string strIni = Path.Combine(Ordner, "ELSTER.ini");
			// Writes with one instance and reads with a new one from the same file, so the value
			// must come back from the file and not from memory.
			new AI_ELSTER_Settings(strIni) { EMailHinweis_HTML = false }.schreibeIni();
			Assert.False(new AI_ELSTER_Settings(strIni).EMailHinweis_HTML);
		}
	}
}
