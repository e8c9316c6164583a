/*
 * Builds a complete set of dBase tables in the working folder, with one branch, till, client,
 * seller and article 000101 in size grid 7. It then drives the back-office batch jobs directly:
 * journal import into VERKFEHL, booking into VERKAUF, the article and price export, the VERKTEMP
 * import and the shipment-confirmation booking. Each job gets a fresh BackgroundWorker and an
 * empty DoWorkEventArgs. Import tests share three folders: the import reads from the incoming
 * folder and moves each file to the success or error folder. Journal lines are built as
 * fixed-width text, with every value placed at a column offset.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using MiroRo.BackOffice;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// Till journals imported into VERKFEHL and booked as sales; their error paths.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class BackOfficeTests : JobDaten
	{
		private readonly string m_strEin, m_strOK, m_strFehler;

		/// <summary>
		/// Each Tag names a table, an index tag and its key expression. The base class takes them
		/// before any table exists, and the jobs seek by these keys (for example VERKFKBP by till,
		/// padded receipt number and position).
		/// </summary>
		public BackOfficeTests() : base(Tag("FILSTAT", "FILSTAT", "KASSE"), Tag("ARTDAT", "ARTDAT", "IARTNR+FILIALE"),
			Tag("VERKFEHL", "VERKFEHL", "JAHR+MONAT+TAG+FILIALE"), Tag("VERKFEHL", "VERKFEID", "ID"), Tag("VERKFRAB", "VERKFRAB", "ID"),
			Tag("VERKFEHL", "VERKFKBP", "KASSE+STR(NUMMER,8)+STR(POS,4)"), Tag("VERKAUF", "VERKDAT", "JAHR+MONAT+TAG"),
			Tag("VERKAUF", "VERKIDAT", "IARTNR+JAHR+MONAT+TAG"), Tag("VERKAUF", "VERK_ART", "IARTNR+GROESSE"), Tag("PREISGRP", "PREISGRP", "IARTNR+GRUPPE"),
			Tag("MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE"), Tag("PERSONAL", "PERSONAL", "NUMMER"), Tag("ARTIKEL", "IARTNR", "IARTNR"),
			Tag("EAN_CODE", "EAN_IART", "IARTNR+GROESSE"), Tag("FIL_PREI", "FIL_PREI", "IARTNR+FILIALE+GRUPPE"),
			Tag("SALAARTI", "SALAARTI", "IARTNR+MANDANT"), Tag("SALAGRPR", "SALAGRPR", "IARTNR+MANDANT+FILIALE+AKTIDATUM"),
			Tag("VERKTEMP", "VERKTEMP", "KASSE+BELEGNR+POS+AUSWAHLNR+AUSWAHLPOS"), Tag("WVIMPKAS", "WVIMPKID", "ID"), Tag("WVIMPKAS", "WVIMPKDZ", "KASSE+DATUM+ZEIT+ART"),
			Tag("WV_KOPF", "WV_KOPF", "IARTNR+VERSCHI_NR"), Tag("WV_POS", "WV_POS", "IARTNR+VERSCHI_NR+GROESSE"))
		{
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 2), F("TYP", 'N', 1) }, t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("FIRMA", "01"); });
			Tab("FIRMEN", new[] { F("NUMMER", 'C', 2), F("NAME1", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "01"); t.Put("MANDANT", "01"); });
			Tab("MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30), F("WAEHRUNG", 'C', 3), F("SPRACHE", 'C', 3), F("HAUPTMANDA", 'C', 1) },
				t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); t.Put("SPRACHE", "049"); t.Put("HAUPTMANDA", "J"); });
			// P_WAEHR in SYSTEM.MEM sets EUR as the system currency. It matches MANDANT's WAEHRUNG
			// and the currency field of the journal header.
			SchreibeMem(Dbf + "SYSTEM.MEM", new System.Collections.Generic.Dictionary<string, string> { { "P_WAEHR", "EUR" } });
			Tab("WAEHRUNG", new[] { F("KURZ", 'C', 3), F("BEZEICH", 'C', 30), F("FAKTOR", 'N', 12, 6), F("DATUM", 'D', 8) });
			Tab("SPRACHEN", new[] { F("NUMMER", 'C', 3), F("LANGUAGE", 'C', 3) }, t => { t.Put("NUMMER", "049"); t.Put("LANGUAGE", "049"); });
			Tab("FILSTAT", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("NAME", 'C', 30), F("UEB_ART", 'C', 1) },
				t => { t.Put("KASSE", "001"); t.Put("FILIALE", "001"); t.Put("NAME", "Kasse Zentrale"); t.Put("UEB_ART", "I"); });
			Tab("PERSONAL", new[] { F("NUMMER", 'C', 6), F("NACHNAME", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "000012"); t.Put("NACHNAME", "Berg"); t.Put("MANDANT", "01"); });
			Tab("KUNDEN", new[] { F("NUMMER", 'C', 6), F("NAME1", 'C', 30) });
			// Grid 7 holds four sizes, and both its GR and GGD columns read 36 to 39 (35 + i).
			// Size text "37" is therefore the second size, index 02.
			Tab("GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4),
				F("GGD1", 'C', 4), F("GGD2", 'C', 4), F("GGD3", 'C', 4), F("GGD4", 'C', 4) },
				t => { t.Put("GG", 7); for (int i = 1; i <= 4; i++) { t.Put("GR" + i, (35 + i).ToString()); t.Put("GGD" + i, (35 + i).ToString()); } });
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("WARGRP", 'C', 4), F("ART", 'N', 2) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); t.Put("WARGRP", "1210"); t.Put("ART", 1); });
			// The price layout is shared by PREISGRP and MANPRGR. One group 01 covers sizes 1 to 4
			// at a cost of 40.00 and a retail price of 99.95.
			FIELD4INFONet[] preis = { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2),
				F("EK_PREIS", 'N', 10, 2), F("VK1", 'N', 10, 2), F("PR_AKTIV", 'C', 3), F("WAEHRUNG", 'C', 3) };
			Action<DBDatei> gruppe = t => { t.Put("MANDANT", "01"); t.Put("IARTNR", "000101"); t.Put("GRUPPE", "01"); t.Put("GRANF", 1); t.Put("GREND", 4); t.Put("GRVON", 1);
				t.Put("GRBIS", 4); t.Put("EK_PREIS", 40.0); t.Put("VK1", 99.95); t.Put("WAEHRUNG", "EUR"); };
			Tab("PREISGRP", preis, gruppe);
			// MANPRGR as 011 reads it: the client's prices with M in front (MEK_PREIS, MMISCHEKN, MVK1...) beside the group's fields
			Tab("MANPRGR", preis.Concat(new[] { F("MEK_PREIS", 'N', 10, 2), F("MRED_SKONT", 'N', 10, 2), F("MMISCHEKB", 'N', 10, 2), F("MMISCHEKN", 'N', 10, 2),
				F("MVK1", 'N', 10, 2), F("MVK2", 'N', 10, 2), F("MVK3", 'N', 10, 2), F("MWAEHRUNG", 'C', 3) }).ToArray(),
				t => { gruppe(t); t.Put("MEK_PREIS", 40.0); t.Put("MMISCHEKN", 38.5); t.Put("MVK1", 99.95); t.Put("MWAEHRUNG", "EUR"); });
			Tab("FIL_PREI", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("VK1", 'N', 10, 2), F("PR_AKTIV", 'C', 3) });
			// Opening stock of 000101 in branch 001 per size is 2, 3, 0, 1. BGR3 is left unset, so
			// it reads 0.
			Tab("ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 5), F("BGR2", 'N', 5), F("BGR3", 'N', 5), F("BGR4", 'N', 5) },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("BGR1", 2); t.Put("BGR2", 3); t.Put("BGR4", 1); });
			Tab("VERKFEHL", new[] { F("ID", 'C', 8), F("NUMMER", 'N', 8), F("IARTNR", 'C', 6), F("ARTIKELNR", 'C', 20), F("VERKAUFER", 'C', 6), F("FILIALE", 'C', 3),
				F("GROESSE", 'C', 2), F("O_GROESSE", 'C', 2), F("GROESSETXT", 'C', 8), F("O_GROESSET", 'C', 8), F("JAHR", 'C', 4), F("MONAT", 'C', 2), F("TAG", 'C', 2),
				F("KRED_KARTE", 'N', 2), F("FEHLER", 'N', 4), F("KUND_NR", 'C', 6), F("ANZ_BUCH", 'N', 3), F("GEBUCHT", 'L', 1), F("KASSE", 'C', 3), F("PERS_NR", 'C', 6),
				F("ALT_FIL1", 'C', 3), F("ALT_FIL2", 'C', 3), F("ZEIT", 'C', 5), F("REDGPOS", 'N', 3), F("REDGVORG", 'N', 3), F("POS", 'N', 4), F("RUECKNAHME", 'L', 1),
				F("RUECKGRUND", 'N', 3), F("RUECKGTEXT", 'C', 40), F("REKLA_KZ", 'N', 1), F("REKLAM_NR", 'C', 10), F("V_DATUM", 'D', 8), F("V_KASSE", 'C', 3),
				F("V_NUMMER", 'N', 8), F("V_POS", 'N', 4), F("V_FILIALE", 'C', 3), F("V_VERKAUFE", 'C', 6), F("VKSTORNO", 'N', 1), F("VERSION", 'N', 2),
				F("WAEHRUNG", 'C', 3), F("MWAEHRUNG", 'C', 3), F("PREIS", 'N', 10, 2), F("MPREIS", 'N', 10, 2), F("PRAEMIE", 'N', 8, 2), F("MPRAEMIE", 'N', 8, 2),
				F("ORG_PREIS", 'N', 10, 2), F("MORG_PREIS", 'N', 10, 2), F("EKN", 'N', 10, 2), F("MEKN", 'N', 10, 2), F("EKB", 'N', 10, 2), F("MEKB", 'N', 10, 2),
				F("VKAKTIV", 'N', 10, 2), F("MVKAKTIV", 'N', 10, 2), F("BUCHDAT", 'C', 8), F("BUCHZEIT", 'C', 6), F("ID_BUCH", 'C', 10) });
			Tab("VERKFRAB", new[] { F("ID", 'C', 8), F("ART", 'N', 2), F("GRUND", 'N', 3), F("BETRAG", 'N', 10, 2) });
			Tab("VERKAUF", new[] { F("ID", 'C', 10), F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("JAHR", 'C', 4), F("MONAT", 'C', 2), F("TAG", 'C', 2), F("ZEIT", 'C', 5),
				F("FILIALE", 'C', 3), F("KASSE", 'C', 3), F("BELEGNR", 'N', 8), F("POS", 'N', 4), F("VERKAUFER", 'C', 6), F("KUND_NR", 'C', 6), F("PREIS", 'N', 10, 2),
				F("MPREIS", 'N', 10, 2), F("ORG_PREIS", 'N', 10, 2), F("VKAKTIV", 'N', 10, 2), F("RABATT", 'N', 10, 2), F("EKB", 'N', 10, 2), F("EKN", 'N', 10, 2),
				F("PRAEMIE", 'N', 8, 2), F("MPRAEMIE", 'N', 8, 2), F("PRAEM_KAS", 'N', 8, 2), F("KRED_KARTE", 'N', 2), F("REDGPOS", 'C', 6), F("REDGVORG", 'C', 6),
				F("ALT_FIL1", 'C', 3), F("GEBUCHT", 'L', 1), F("UMTAUSCH", 'L', 1), F("REKLAMIERT", 'L', 1), F("STORNO", 'L', 1) });
			// The three folders are created up front. The import throws ArgumentException when the
			// incoming folder is missing, as the last test shows.
			m_strEin = Path.Combine(Ordner, "kasse");
			m_strOK = Path.Combine(Ordner, "kasse_ok");
			m_strFehler = Path.Combine(Ordner, "kasse_fehler");
			foreach (string s in new[] { m_strEin, m_strOK, m_strFehler })
				Directory.CreateDirectory(s);
		}

		/// <summary>
		/// A fixed-width journal line: each value at its column.
		/// </summary>
		private static string Zeile(int iLaenge, params object[] werte)
		{
			// Starts from a line of spaces of the given length. Values are given as offset/text
			// pairs, and each text is copied over the line at its offset. Example: Zeile(6, 0,
			// "11", 2, "ab") gives "11ab  ". A text running past the end makes CopyTo throw.
			char[] z = new string(' ', iLaenge).ToCharArray();
			for (int i = 0; i < werte.Length; i += 2)
				((string)werte[i + 1]).CopyTo(0, z, (int)werte[i], ((string)werte[i + 1]).Length);
			return new string(z);
		}

		/// <summary>
		/// Builds a header record: type "11", 514 columns wide. The receipt number sits at column
		/// 11, the date (ddMMyyyy) at 88, the time (HHmmss) at 96 and the currency at 511.
		/// </summary>
		private static string Kopf(string strBeleg, DateTime dt) => Zeile(514, 0, "11", 2, "0001", 6, "00100", 11, strBeleg, 20, "                   1", 40, "01",
			61, "0", 88, dt.ToString("ddMMyyyy"), 96, dt.ToString("HHmmss"), 154, "0", 156, "0001", 511, "EUR");

		/// <summary>
		/// Builds a position record: type "12", 508 columns wide. The seller sits at column 11,
		/// article number 12345678901 at 85 and the size text at 161, followed by four 16-digit
		/// amount fields from column 169 on.
		/// </summary>
		private static string Position(string strVerkaeufer, string strGroesse) => Zeile(508, 0, "12", 2, "0002", 6, "02000", 11, strVerkaeufer, 29, "0", 30, "0", 34, "1900",
			38, "0001000", 65, "0001010200", 85, "12345678901", 161, strGroesse, 169, "0000000000009995", 201, "0000000000000000", 217, "0000000000008995",
			233, "0000000000001000", 470, "00");

		/// <summary>
		/// Lines are joined with CRLF, the last one terminated too, and written in code page 1252.
		/// </summary>
		private static void Journal(string strDatei, params string[] zeilen) => File.WriteAllText(strDatei, string.Join("\r\n", zeilen) + "\r\n", Encoding.GetEncoding(1252));

		/// <summary>
		/// Progress reporting and cancellation are switched on because the jobs report progress
		/// through the worker and may check it for cancellation.
		/// </summary>
		private static BackgroundWorker Worker() => new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };

		[Fact]
		public void KassenjournalWirdImportiertUndAlsVerkaufGebucht()
		{
			// The sale lies on the previous day at 10:15, so it is never in the future, whenever
			// the test runs.
			DateTime dt = DateTime.Today.AddDays(-1).AddHours(10).AddMinutes(15);
			// Sets the closing year to the sale's year and the closing month to 12.
			File.WriteAllText(Dbf + "global.ini", "[Einstellungen]\r\nAbschlussJahr=" + dt.Year + "\r\nAbschlussMonat=12\r\n");
			// Receipt 00042 has one position sold by seller 000012, who exists in PERSONAL, in
			// size text "37".
			Journal(Path.Combine(m_strEin, "journal_001.txt"), Kopf("00042", dt), Position("000012", "37"));

			Misc.importiereJournaldateienSalamander(true, m_strEin, m_strOK, m_strFehler, Worker(), new DoWorkEventArgs(null));

			Assert.Empty(Directory.GetFiles(m_strEin));
			Assert.Single(Directory.GetFiles(m_strOK, "journal_001.txt", SearchOption.AllDirectories));
			// The import moves the journal to the success folder (possibly into a subfolder, hence
			// AllDirectories). It leaves one unbooked VERKFEHL row whose NUMMER is 1000042 for
			// receipt 00042 of this journal.
			Assert.Equal(1, Zaehle("VERKFEHL", d => d.GetTrim("IARTNR") == "000101" && d.GetInt("NUMMER") == 1000042 && !d.GetBool("GEBUCHT")));

			// Booking is given a HISBackOfficeTool.ini path under Dbf that the test does not
			// write.
			Misc.bucheVERKFEHL(true, null, Path.Combine(Dbf, "HISBackOfficeTool.ini"), Worker(), new DoWorkEventArgs(null));

			Assert.Equal(1, Zaehle("VERKFEHL", d => d.GetBool("GEBUCHT")));
			// The booked sale carries size 02, which is "37" resolved through grid 7, and price
			// 89.95 rather than the 99.95 list price.
			Assert.Equal(1, Zaehle("VERKAUF", d => d.GetTrim("IARTNR") == "000101" && d.GetTrim("GROESSE") == "02" && d.GetTrim("FILIALE") == "001"
				&& d.GetDouble("PREIS") == 89.95 && d.GetTrim("VERKAUFER") == "000012"));
			using (DBDatei d = new DBDatei("ARTDAT"))
			{
				d.select("ARTDAT");
				Assert.Equal(0, d.HISSeek("000101001"));
				// Selling one piece of size 02 lowers BGR2 from 3 to 2. The other sizes keep their
				// stock.
				Assert.Equal(new[] { 2, 2, 0, 1 }, new[] { d.GetInt("BGR1"), d.GetInt("BGR2"), d.GetInt("BGR3"), d.GetInt("BGR4") });
			}
		}

		[Fact]
		public void ArtikelUndPreiseWerdenFuerLogwareExportiert()
		{
			// Replaces the till table with a till of transfer type "S" and SONST_ART 1, with data
			// return switched on, so that branch 001 receives the export.
			Tab("FILSTAT", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("UEB_ART", 'C', 1), F("SONST_ART", 'N', 2), F("DATEN_RCK", 'L', 1) },
				t => { t.Put("KASSE", "001"); t.Put("FILIALE", "001"); t.Put("UEB_ART", "S"); t.Put("SONST_ART", 1); t.Put("DATEN_RCK", true); });
			Tab("ARTI_ART", new[] { F("TEXT", 'C', 30), F("MWST", 'N', 1) }, t => { t.Put("TEXT", "Schuhe"); t.Put("MWST", 1); });
			Tab("SAISONS", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30) });
			Tab("FORMEN", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30) }, t => { t.Put("NUMMER", 1); t.Put("TEXT", "Pumps"); });
			Tab("LIEFERER", new[] { F("NUMMER", 'C', 5), F("NAME1", 'C', 30) });
			Tab("EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) }, t => { t.Put("IARTNR", "000101"); t.Put("GROESSE", "02"); t.Put("CODE", "4006381333931"); });
			Tab("ART_TXT2", new[] { F("IARTNR", 'C', 6), F("ART", 'N', 2), F("POS", 'N', 2), F("TEXT", 'C', 60) });
			// Builds 40 size fields (GROESSE1..40) followed by 40 price fields (PREIS1..40).
			// SALAARTI gets only the size half, while SALAGRPR gets both halves.
			FIELD4INFONet[] groessen = new FIELD4INFONet[80];
			for (int i = 0; i < 40; i++)
			{
				groessen[i] = F("GROESSE" + (i + 1), 'C', 8);
				groessen[40 + i] = F("PREIS" + (i + 1), 'N', 10, 2);
			}
			Tab("SALAARTI", new[] { F("IARTNR", 'C', 6), F("MANDANT", 'C', 2), F("ARTIKELNR", 'C', 20), F("SAISON", 'C', 4), F("WG", 'C', 16), F("BEZEICHNUN", 'C', 20),
				F("WAEHRUNG", 'C', 3), F("LIEFNR", 'C', 6), F("LIEFNAME", 'C', 20), F("FABARTNR", 'C', 20), F("ZOLLTARIF", 'C', 6), F("MWSTINDEX", 'C', 2),
				F("MMISCHEK", 'N', 10, 2), F("VSS", 'C', 8), F("ANZAHL", 'N', 2), F("GRANF", 'N', 2), F("PRUEFDAT", 'C', 14) }.Concat(groessen.Take(40)).ToArray());
			Tab("SALAGRPR", new[] { F("IARTNR", 'C', 6), F("MANDANT", 'C', 2), F("FILIALE", 'C', 3), F("AKTIDATUM", 'C', 12), F("WAEHRUNG", 'C', 3), F("ANZAHL", 'N', 2),
				F("PRUEFDAT", 'C', 14) }.Concat(groessen).ToArray());
			string strExport = Path.Combine(Ordner, "logware");
			Directory.CreateDirectory(strExport);

			// First run of the export, with the second flag true. Each export file is found by
			// name pattern, and Single requires exactly one match.
			AI_BackofficeLogwareExport.DatenAufbereiten(true, true, null, strExport, Worker(), new DoWorkEventArgs(null));

			// The article file holds two lines, starting 0471 and 0472. In the second line,
			// columns 16 to 35 carry the article number and columns 60 to 75 the goods group.
			string[] artikel = File.ReadAllLines(Directory.GetFiles(strExport, "01_ARTST_ARTIKEL_*.DAT").Single());
			Assert.Equal(2, artikel.Length);
			Assert.StartsWith("0471", artikel[0]);
			Assert.StartsWith("0472", artikel[1]);
			Assert.Equal("12345678901", artikel[1].Substring(16, 20).Trim());
			Assert.Equal("1210", artikel[1].Substring(60, 16).Trim());
			string[] barcodes = File.ReadAllLines(Directory.GetFiles(strExport, "01_ARTST_BARCODES_*.DAT").Single());
			// One barcode line carries the EAN from EAN_CODE in columns 16 to 35 and the code
			// 1234567890137 from column 36 on.
			Assert.Contains(barcodes, z => z.StartsWith("0142") && z.Substring(16, 20).Trim() == "4006381333931" && z.Substring(36).Trim() == "1234567890137");
			string[] preise = File.ReadAllLines(Directory.GetFiles(strExport, "01_001_ARTST_PREISE_*.DAT").Single());
			Assert.Contains(preise, z => z.Contains("12345678901"));
			// The export records the article in SALAARTI: ANZAHL 4 is the size count of grid 7,
			// and GROESSE3 is "38" (35 + 3).
			Assert.Equal(1, Zaehle("SALAARTI", d => d.GetTrim("IARTNR") == "000101" && d.GetInt("ANZAHL") == 4 && d.GetTrim("GROESSE3") == "38"));
		}

		[Fact]
		public void LogwareFolgeexportUebergehtDenMandantenOhneExportdatei()
		{
			// Runs the whole first-export test to build the tables, the export folder and its
			// first files.
			ArtikelUndPreiseWerdenFuerLogwareExportiert();
			// a tracked article of client 02, for which no till takes the export
			using (DBDatei arti = new DBDatei("SALAARTI"))
			{
				// Adds a client-02 row to SALAARTI with an old check timestamp. No till table row
				// makes client 02 receive an export.
				arti.appendBlank();
				arti.Put("IARTNR", "000202");
				arti.Put("MANDANT", "02");
				arti.Put("PRUEFDAT", "20200101000000");
				arti.flush();
			}
			// the backup folder is named by the second of the run
			Directory.Delete(Path.Combine(Dbf, "Backup"), true);

			// A follow-up run, with the second flag false.
			AI_BackofficeLogwareExport.DatenAufbereiten(true, false, null, Path.Combine(Ordner, "logware"), Worker(), new DoWorkEventArgs(null));

			// The client-02 row is still there, exactly once, after the follow-up run.
			Assert.Equal(1, Zaehle("SALAARTI", d => d.GetTrim("MANDANT") == "02"));
		}

		[Fact]
		public void KassenjournalMitFehlerhaftemSatzLandetImFehlerordner()
		{
			// Seller 000000 is not in PERSONAL, so the position cannot be imported.
			DateTime dt = DateTime.Today.AddDays(-1).AddHours(10);
			// The import writes its log below this folder, in subfolder "00", and the test reads
			// the log from there.
			Directory.CreateDirectory(Path.Combine(Dbf, "XChange", "Protokolle"));
			Journal(Path.Combine(m_strEin, "journal_002.txt"), Kopf("00043", dt), Position("000000", "37"));

			Misc.importiereJournaldateienSalamander(true, m_strEin, m_strOK, m_strFehler, Worker(), new DoWorkEventArgs(null));

			Assert.Single(Directory.GetFiles(m_strFehler, "journal_002.txt", SearchOption.AllDirectories));
			Assert.Empty(Directory.GetFiles(m_strOK, "*", SearchOption.AllDirectories));
			// No row at all reaches VERKFEHL: the header is rejected together with its bad
			// position.
			Assert.Equal(0, Zaehle("VERKFEHL", d => true));
			string strProtokoll = File.ReadAllText(Assert.Single(Directory.GetFiles(Path.Combine(Dbf, "XChange", "Protokolle", "00"))));
			Assert.Contains("journal_002.txt", strProtokoll);
		}

		[Fact]
		public void VERKTEMPDateiDerKasseWirdEinmalGespeichert()
		{
			// VERKTEMP is created with the full field set the semicolon import fills.
			Tab("VERKTEMP", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("ART", 'N', 2), F("BELEGNR", 'C', 10), F("POS", 'C', 3), F("DATUM", 'D', 8),
				F("ZEIT", 'C', 5), F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("MENGE", 'N', 4), F("PREIS", 'N', 10, 2), F("WAEHRUNG", 'C', 3), F("PERSNR", 'N', 6),
				F("KUND_NR", 'C', 6), F("REDGRUND_P", 'N', 2), F("REDGRUND_V", 'N', 2), F("AUSWAHLNR", 'C', 8), F("AUSWAHLPOS", 'C', 3), F("STORNIERT", 'L', 1),
				F("IMP_DATUM", 'C', 8), F("IMP_ZEIT", 'C', 6), F("AZ", 'C', 4), F("AZDAT", 'C', 8) });
			Directory.CreateDirectory(Path.Combine(Dbf, "XChange", "Protokolle"));
			// The same semicolon-separated sale, dated the previous day as dd.MM.yyyy and ending
			// with selection number A0000042 and position 3, is written to two files.
			string strZeile = "2;1;4521;1;000101;37;1;1;99.95;EUR;12;1;10:15;;;;" + DateTime.Today.AddDays(-1).ToString("dd.MM.yyyy") + ";;;;A0000042;3";
			File.WriteAllText(Path.Combine(m_strEin, "verktemp_1.txt"), strZeile + "\r\n");
			File.WriteAllText(Path.Combine(m_strEin, "verktemp_2.txt"), strZeile + "\r\n");

			Misc.importiereVERKTEMPSalamander(true, m_strEin, m_strOK, m_strFehler, Worker(), new DoWorkEventArgs(null));

			// the branch stands in KASSE (the register is part of BELEGNR), so the second file is a duplicate
			Assert.Equal(1, Zaehle("VERKTEMP", d => true));
			// The single row carries KASSE 001, the selection number and position, and STORNIERT
			// set.
			Assert.Equal(1, Zaehle("VERKTEMP", d => d.GetStr("KASSE") == "001" && d.GetTrim("AUSWAHLNR") == "A0000042" && d.GetTrim("AUSWAHLPOS") == "3" && d.GetBool("STORNIERT")));
		}

		[Fact]
		public void VersandbestaetigungBuchtJedemSatzSeineMenge()
		{
			// A second branch, 002, is added as the receiving side of shipment AN0000000001 (type
			// KA, from 001 to 002).
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 2), F("TYP", 'N', 1) },
				t => { t.Put("NUMMER", "001"); t.Put("FIRMA", "01"); }, t => { t.Put("NUMMER", "002"); t.Put("FIRMA", "01"); });
			Tab("WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("ART", 'C', 2), F("STATUS", 'C', 2), F("VONFIL", 'C', 3), F("ANFIL", 'C', 3) },
				t => { t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "AN0000000001"); t.Put("ART", "KA"); t.Put("VONFIL", "001"); t.Put("ANFIL", "002"); });
			Tab("WV_POS", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE_SOLL", 'N', 5), F("MENGE_IST", 'N', 5), F("ERLEDIGT", 'D', 8),
				F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4) });
			Tab("WV_ANFOR", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("KONTROLLNR", 'C', 12), F("MENGE", 'N', 5), F("ABDATUM", 'D', 8),
				F("ABZEIT", 'C', 4), F("ANDATUM", 'D', 8), F("ANZEIT", 'C', 4) });
			string strDatum = DateTime.Today.AddDays(-1).ToString("yyyyMMdd");
			// Builds confirmation records for the same shipment that differ only in ID, size and
			// quantity.
			Func<string, string, int, Action<DBDatei>> satz = (strID, strGroesse, iMenge) => t => { t.Put("ID", strID); t.Put("KASSE", "001"); t.Put("VERSCHI_NR", "AN0000000001");
				t.Put("VERSNR_ORG", "AN0000000001"); t.Put("NUMMER", "1"); t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("VONFILIALE", "001"); t.Put("ANFILIALE", "002");
				t.Put("GROESSE", strGroesse); t.Put("MENGE", iMenge); t.Put("DATUM", strDatum); t.Put("ZEIT", "101500"); t.Put("ART", "BA"); };
			Tab("WVIMPKAS", new[] { F("ID", 'C', 8), F("KASSE", 'C', 3), F("VERSCHI_NR", 'C', 12), F("VERSNR_ORG", 'C', 12), F("NUMMER", 'C', 10), F("LAUFNR", 'C', 3),
				F("IARTNR", 'C', 6), F("ARTIKELNR", 'C', 20), F("FILIALE", 'C', 3), F("VONFILIALE", 'C', 3), F("ANFILIALE", 'C', 3), F("GROESSE", 'C', 2), F("GROESSETXT", 'C', 5),
				F("MENGE", 'N', 5), F("MENGE_ORG", 'N', 5), F("MENGE_SOLL", 'N', 5), F("MESOLL_ORG", 'N', 5), F("MENGE_GEBU", 'N', 5), F("DATUM", 'C', 8), F("ZEIT", 'C', 6),
				F("ART", 'C', 2), F("TRANS_ID", 'C', 20), F("PERSNR", 'C', 4), F("ALT_FIL1", 'C', 3), F("AF1_MENGE", 'N', 5), F("AF1_VERSNR", 'C', 12), F("ALT_FIL2", 'C', 3),
				F("AF2_MENGE", 'N', 5), F("AF2_VERSNR", 'C', 12), F("ANZ_BUCH", 'N', 3), F("FEHLER", 'N', 3), F("GEBUCHT", 'L', 1), F("BUCHDAT", 'C', 8), F("BUCHZEIT", 'C', 6) },
				satz("00000001", "01", 2), satz("00000002", "02", 1));

			// The transfer object is passed by ref to buchen, which may replace it.
			global::MiroRo.Umlagern.AI_Umlager umlager = new global::MiroRo.Umlagern.AI_Umlager();
			// The confirmation is opened by the first ID only, yet buchen must return OK and book
			// both records of the shipment.
			using (AI_KasseWV wv = new AI_KasseWV("00000001"))
				Assert.Equal(Misc.BackOfficeFehlerCode.OK, wv.buchen(ref umlager, null, DateTime.Now, false, false, false, false, false, false, true));

			// Each record is booked with its own quantity, 2 for size 01 and 1 for size 02, not
			// with a shared total.
			Assert.Equal(1, Zaehle("WVIMPKAS", d => d.GetStr("ID") == "00000001" && d.GetBool("GEBUCHT") && d.GetInt("MENGE_GEBU") == 2));
			Assert.Equal(1, Zaehle("WVIMPKAS", d => d.GetStr("ID") == "00000002" && d.GetBool("GEBUCHT") && d.GetInt("MENGE_GEBU") == 1));
		}

		[Fact]
		public void ImportAusFehlendemOrdnerWirdAbgewiesen()
		{
			// Both imports refuse an incoming folder that does not exist, with ArgumentException.
			Assert.Throws<ArgumentException>(() => Misc.importiereJournaldateienSalamander(true, Path.Combine(Ordner, "fehlt"), m_strOK, m_strFehler, Worker(), new DoWorkEventArgs(null)));
			Assert.Throws<ArgumentException>(() => Misc.importiereVERKTEMPSalamander(true, Path.Combine(Ordner, "fehlt"), m_strOK, m_strFehler, Worker(), new DoWorkEventArgs(null)));
		}
	}
}
