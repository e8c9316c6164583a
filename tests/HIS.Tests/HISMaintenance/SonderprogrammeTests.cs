/*
 * Calls the static maintenance routines of Sonderprogramme against dBase tables written into a
 * fresh data folder, then reads the tables back with Zeilen to compare trimmed field values. The
 * constructor registers the tables and their keys, writes global.ini and an empty GROESSEN table,
 * and makes AI_Einstellungen take its size count from that table. Dispose removes GROESSEN and
 * reads the count again, so a process-wide value does not carry into the next test. Any dialog a
 * routine opens must have a Bediener handler registered before the routine runs, because the call
 * blocks until the dialog closes. SpeichereUnter handles Mono's save dialog, and chained handlers
 * collect or count message boxes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using HIS.Tests.HisGui;
using HISMaintenance;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HISMaintenance
{
	/// <summary>
	/// 009's maintenance programs on a data folder in temp: the head office's totals rebuilt from
	/// the branches, a branch renumbered in every table, the transfers' records without a header
	/// cleaned, the customers anonymised from Messedaten.txt, the GTIN list as CSV; the start with
	/// an unknown program. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class SonderprogrammeTests : global::HIS.Tests.MiroRo.JobOrdner
	{
		public SonderprogrammeTests()
		{
			// The arguments go in threes. The third of each three is a key expression over the
			// table's fields, such as IARTNR+FILIALE.
			Dictio("ARTDAT", "ARTDAT", "IARTNR+FILIALE", "ARTBEST", "ARTBEST", "IARTNR+FILIALE", "ARTIKEL", "ARTIKEL", "IARTNR",
				"FILIALEN", "FILIALEN", "NUMMER", "EAN_CODE", "EAN_IART", "IARTNR+GROESSE", "ARTIKEL", "IARTNR", "IARTNR",
				"PREISGRP", "PREISGRP", "IARTNR+GRUPPE", "MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE",
				"WV_KOPF", "WV_KOPF", "IARTNR+VERSCHI_NR", "WV_POS", "WV_POS", "IARTNR+VERSCHI_NR+GROESSE",
				"WV_TRANS", "WV_TRANS", "ID", "RUESTANF", "RUESTANF", "ID+LFD_NR");
			// the head office's totals are the branch "000"; two sizes
			File.WriteAllText(m_strDbf + "global.ini", "[Einstellungen]\r\nSumZeiFIL=000\r\n");
			// GROESSEN holds no records; its fields GR1 and GR2 give the two sizes. The call below
			// makes the size count come from this table instead of a value left by an earlier
			// test.
			Tabelle(m_strDbf + "GROESSEN", new[] { F("GG", 'N', 4), F("GR1", 'C', 4), F("GR2", 'C', 4) });
			using (global::MiroRo.Misc.AI_Einstellungen e = new global::MiroRo.Misc.AI_Einstellungen())
				e.getMaxGroesse(true);
		}

		/// <summary>
		/// The number of sizes stays in AI_Einstellungen's process-wide value; read again without
		/// GROESSEN it is 0, so the next test counts its own sizes.
		/// </summary>
		public override void Dispose()
		{
			// Every file whose name starts GROESSEN. is removed, not only the table itself.
			foreach (string strDatei in Directory.GetFiles(m_strDbf, "GROESSEN.*"))
				File.Delete(strDatei);
			using (global::MiroRo.Misc.AI_Einstellungen e = new global::MiroRo.Misc.AI_Einstellungen())
				e.getMaxGroesse(true);
			base.Dispose();
		}

		/// <summary>
		/// Opens the table and walks it with HISTop, eof and HISSkip, joining the trimmed values of
		/// the requested fields with "|" into one string per record. An empty table gives an empty
		/// list. The renumber test shows the walk follows record order, since ARTDAT comes back as
		/// 004 before 001.
		/// </summary>
		private static List<string> Zeilen(string strTabelle, params string[] vstrFelder)
		{
			List<string> list = new List<string>();
			using (DBDatei d = new DBDatei(strTabelle))
			{
				d.select();
				for (d.HISTop(); !d.eof(); d.HISSkip())
					list.Add(string.Join("|", vstrFelder.Select(f => d.GetTrim(f))));
				d.close();
			}
			return list;
		}

		[Fact]
		public void SummensaetzeNeuBerechnenSummiertDieFilialenInDieZentrale()
		{
			FIELD4INFONet[] artdat = { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4), F("BGR2", 'N', 4), F("VGR1", 'N', 4), F("VGR2", 'N', 4), F("AZ", 'C', 4) };
			// Branch 001 has BGR1 2, BGR2 1, VGR1 1; branch 002 has BGR1 3, VGR1 4, VGR2 2. The
			// head office's stale 9s must be replaced by the sums 5, 1, 5, 2.
			Tabelle(m_strDbf + "ARTDAT", artdat,
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "000"); t.Put("BGR1", 9); t.Put("VGR2", 9); },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("BGR1", 2); t.Put("BGR2", 1); t.Put("VGR1", 1); },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "002"); t.Put("BGR1", 3); t.Put("VGR1", 4); t.Put("VGR2", 2); });
			// Branch 001 ordered 6 of size 1 in 2025/03 dekade 2, and branch 002 ordered 4 of size
			// 2 in 2025/02 dekade 3. The head-office record is therefore expected as 2025/02/3
			// holding 6 and 4.
			Tabelle(m_strDbf + "ARTBEST", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("JAHR", 'C', 4), F("MONAT", 'C', 2), F("DEKADE", 'C', 1),
				F("BEGR1", 'N', 5), F("BEGR2", 'N', 5), F("AZ", 'C', 4) },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("JAHR", "2025"); t.Put("MONAT", "03"); t.Put("DEKADE", "2"); t.Put("BEGR1", 6); },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "002"); t.Put("JAHR", "2025"); t.Put("MONAT", "02"); t.Put("DEKADE", "3"); t.Put("BEGR2", 4); });
			// The stale ANZ_BEST of 7 is expected to become 2 after the rebuild.
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ANZ_BEST", 'N', 6) }, t => { t.Put("IARTNR", "000101"); t.Put("ANZ_BEST", 7); });

			Sonderprogramme.SummensaetzeNeuBerechnen(true, true, true);

			// The rows are sorted before comparing, so the assert does not depend on where the
			// rebuilt head-office record sits.
			Assert.Equal(new[] { "000101|000|5|1|5|2", "000101|001|2|1|1|0", "000101|002|3|0|4|2" },
				Zeilen("ARTDAT", "IARTNR", "FILIALE", "BGR1", "BGR2", "VGR1", "VGR2").OrderBy(s => s));
			// the head office's order: the sizes summed, dated as the earliest branch order
			Assert.Contains("000101|000|2025|02|3|6|4", Zeilen("ARTBEST", "IARTNR", "FILIALE", "JAHR", "MONAT", "DEKADE", "BEGR1", "BEGR2"));
			Assert.Equal(new[] { "2" }, Zeilen("ARTIKEL", "ANZ_BEST"));
		}

		[Fact]
		public void AendereFilialNrNummeriertDieFilialeInJederTabelleUm()
		{
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); }, t => { t.Put("NUMMER", "002"); t.Put("NAME1", "Nord"); });
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4) },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "002"); t.Put("BGR1", 3); },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("BGR1", 1); });
			Tabelle(m_strDbf + "WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("VONFIL", 'C', 3), F("ANFIL", 'C', 3) },
				t => { t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "1"); t.Put("VONFIL", "001"); t.Put("ANFIL", "002"); });
			// The customer number 000002 ends in the old branch number 002 but must not be
			// rewritten.
			Tabelle(m_strDbf + "KUNDEN", new[] { F("NUMMER", 'C', 6), F("NAME1", 'C', 30) }, t => { t.Put("NUMMER", "000002"); });
			// Closes a message box that comes up during the renumbering, so the call can return.
			Bediener.Bediene(f => f.GetType().Name == "MessageBoxForm", f => f.Close());

			// Branch 002 is renumbered to 004, and a return value of 0 is expected.
			Assert.Equal(0, Sonderprogramme.aendereFilialNr("002", "004", true, true));

			Assert.Equal(new[] { "001", "004" }, Zeilen("FILIALEN", "NUMMER"));
			// Only the branch field changes, and both records keep their order and values.
			Assert.Equal(new[] { "004|3", "001|1" }, Zeilen("ARTDAT", "FILIALE", "BGR1"));
			// Both branch fields of a transfer are covered: VONFIL 001 stays and ANFIL 002 becomes
			// 004.
			Assert.Equal(new[] { "001|004" }, Zeilen("WV_KOPF", "VONFIL", "ANFIL"));
			// a field that holds no branch keeps its value
			Assert.Equal(new[] { "000002" }, Zeilen("KUNDEN", "NUMMER"));
		}

		[Fact]
		public void BereinigeReferenzenWVLoeschtDieSaetzeOhneWarenverschiebung()
		{
			// Only transfer 1 has a header. Records that point at transfer 2 are the ones expected
			// to go.
			Tabelle(m_strDbf + "WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("RUEST_ID", 'C', 6) },
				t => { t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "1"); });
			Tabelle(m_strDbf + "WV_POS", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2) },
				t => { t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "1"); t.Put("GROESSE", "01"); });
			Tabelle(m_strDbf + "WV_TRANS", new[] { F("ID", 'C', 20), F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12) },
				t => { t.Put("ID", "T1"); t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "1"); },
				t => { t.Put("ID", "T2"); t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "2"); });
			// the season picking's scans of transfer 1 and of transfer 2, which is gone
			Tabelle(m_strDbf + "RUESTANF", new[] { F("ID", 'C', 6), F("LFD_NR", 'C', 5), F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2) },
				t => { t.Put("ID", "000001"); t.Put("LFD_NR", "00001"); t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "1"); t.Put("GROESSE", "01"); },
				t => { t.Put("ID", "000001"); t.Put("LFD_NR", "00002"); t.Put("IARTNR", "000101"); t.Put("VERSCHI_NR", "2"); t.Put("GROESSE", "01"); });
			// No wait form is handed in; the routine gets the variable by reference.
			global::HISForm.Tools.AI_WaitForm wait = null;

			// After the call, WV_TRANS keeps only T1, RUESTANF keeps only the scan of transfer 1,
			// and the position of transfer 1 stays.
			Assert.Equal(0, Sonderprogramme.bereinigeReferenzen_WV(ref wait, true));

			Assert.Equal(new[] { "T1" }, Zeilen("WV_TRANS", "ID"));
			Assert.Equal(new[] { "00001" }, Zeilen("RUESTANF", "LFD_NR"));
			Assert.Equal(new[] { "000101|1|01" }, Zeilen("WV_POS", "IARTNR", "VERSCHI_NR", "GROESSE"));
		}

		[Fact]
		public void MessedatenAnonymisiertDieKunden()
		{
			Tabelle(m_strDbf + "KUNDEN", new[] { F("NUMMER", 'C', 6), F("NAME1", 'C', 30), F("STRASSE", 'C', 30), F("UMSATZ", 'N', 10, 2) },
				t => { t.Put("NUMMER", "000001"); t.Put("NAME1", "Meier"); t.Put("STRASSE", "Lindenweg 3"); t.Put("UMSATZ", 300.0); },
				t => { t.Put("NUMMER", "000002"); t.Put("NAME1", "Schulze"); t.Put("STRASSE", "Am Markt 12"); t.Put("UMSATZ", 50.0); });
			// the program looks for the table as the data set spells it
			File.Move(m_strDbf + "KUNDEN.dbf", m_strDbf + "KUNDEN.DBF");
			// The file sits in the job folder, not the data folder, and a line starting with # is
			// skipped. Each rule line is table;field;rule. CONSTSTR sets NAME1 to Mustermann.
			// REPLSTR replaces each run of digits with 1, so "Am Markt 12" becomes "Am Markt 1".
			// DIV(10) turns UMSATZ 300 into 30.00 and 50 into 5.00.
			File.WriteAllText(Path.Combine(m_strOrdner, "Messedaten.txt"),
				"# Kunden fuer die Messe\r\nKUNDEN.DBF;NAME1;CONSTSTR(Mustermann)\r\nKUNDEN.DBF;STRASSE;REPLSTR([0-9]+|1)\r\nKUNDEN.DBF;UMSATZ;DIV(10)\r\n");

			Sonderprogramme.Messedaten();

			Assert.Equal(new[] { "000001|Mustermann|Lindenweg 1|30.00", "000002|Mustermann|Am Markt 1|5.00" },
				Zeilen("KUNDEN", "NUMMER", "NAME1", "STRASSE", "UMSATZ"));
		}

		[Fact]
		public void GTINTabelleSchreibtDieEAN13MitBestandUndPreis()
		{
			// There are two 13-digit codes and one 12-digit code. Only the 13-digit codes are
			// expected in the CSV.
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) },
				t => { t.Put("IARTNR", "000101"); t.Put("GROESSE", "01"); t.Put("CODE", "4006381333931"); },
				t => { t.Put("IARTNR", "000101"); t.Put("GROESSE", "02"); t.Put("CODE", "400638133394"); },
				t => { t.Put("IARTNR", "000102"); t.Put("GROESSE", "02"); t.Put("CODE", "4006381333948"); });
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4), F("BGR2", 'N', 4) },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "000"); t.Put("BGR1", 5); t.Put("BGR2", 2); });
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "01190000042"); });
			// Article 000101 has a price-group price of 89.95 and a client price of 79.95 in
			// MANPRGR. The CSV is expected to show 79.95.
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2), F("VK1", 'N', 9, 2), F("PR_AKTIV", 'C', 3) },
				t => { t.Put("IARTNR", "000101"); t.Put("GRUPPE", "01"); t.Put("GRVON", 1); t.Put("GRBIS", 2); t.Put("VK1", 89.95); t.Put("PR_AKTIV", "1"); });
			Tabelle(m_strDbf + "MANPRGR", new[] { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2), F("VK1", 'N', 9, 2), F("PR_AKTIV", 'C', 3) },
				t => { t.Put("MANDANT", "01"); t.Put("IARTNR", "000101"); t.Put("GRUPPE", "01"); t.Put("GRVON", 1); t.Put("GRBIS", 2); t.Put("VK1", 79.95); t.Put("PR_AKTIV", "1"); });
			string strCsv = Path.Combine(m_strOrdner, "gtin.csv");
			// The handler is registered before the routine runs, because the routine asks for the
			// output file through a modal save dialog.
			SpeichereUnter(strCsv);

			Sonderprogramme.GTIN_Tabelle_Ausspielen(true);

			// the 12-digit code is left out; the head office's stock and the client's active price of
			// the size, 0 for an article without records
			Assert.Equal(new[] { "4006381333931;5;79.95", "4006381333948;0;0.00" }, File.ReadAllLines(strCsv));
		}

		[Fact]
		public void GTINTabelleOhneEANCodeWirdMitMeldungAbgebrochen()
		{
			// Only ARTDAT exists, with no EAN_CODE table.
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4) });
			string strCsv = Path.Combine(m_strOrdner, "gtin.csv");
			SpeichereUnter(strCsv);
			bool bMeldung = false;
			Bediener.Bediene(f => f.GetType().Name == "MessageBoxForm", f => { bMeldung = true; f.Close(); });

			Sonderprogramme.GTIN_Tabelle_Ausspielen(true);

			Assert.True(bMeldung);
			// The routine stops before writing, so no CSV is created even though a save handler is
			// waiting.
			Assert.False(File.Exists(strCsv));
		}

		[Fact]
		public void GTINGroessenpruefungImAutomodusLaeuftOhneMeldung()
		{
			// a code of an article without price group records
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) },
				t => { t.Put("IARTNR", "000102"); t.Put("GROESSE", "02"); t.Put("CODE", "4006381333948"); });
			// The table is renamed to the uppercase .DBF spelling, which is the name the routine
			// opens.
			File.Move(m_strDbf + "EAN_CODE.dbf", m_strDbf + "EAN_CODE.DBF");
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2) });
			Tabelle(m_strDbf + "MANPRGR", new[] { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2) });
			// The single client 01 is marked as the main client with J.
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("HAUPTMANDA", 'C', 1) }, t => { t.Put("NUMMER", "01"); t.Put("HAUPTMANDA", "J"); });
			string strProtokoll = Path.Combine(m_strOrdner, "gtin.log");
			bool bMeldung = false, bFertig = false;
			// The handler matches only while bFertig is false, so a box opened after the routine
			// returns is not counted here.
			Bediener.Bediene(f => !bFertig && f.GetType().Name == "MessageBoxForm", f => { bMeldung = true; f.Close(); });

			// In automatic mode (true), the result is expected only as one line in the log file,
			// with no message box.
			Sonderprogramme.pruefeGTIN_GrAnf_GrEnd(true, strProtokoll);
			bFertig = true;

			Assert.False(bMeldung);
			Assert.Equal(new[] { "Tabelle EAN_CODE ok. (Es wurden keine Einträge gelöscht)" }, File.ReadAllLines(strProtokoll));
		}

		[Fact]
		public void GTINGroessenpruefungNenntDenArtikelOhnePreisgruppe()
		{
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) },
				t => { t.Put("IARTNR", "000102"); t.Put("GROESSE", "02"); t.Put("CODE", "4006381333948"); });
			File.Move(m_strDbf + "EAN_CODE.dbf", m_strDbf + "EAN_CODE.DBF");
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2) });
			Tabelle(m_strDbf + "MANPRGR", new[] { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2) });
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("HAUPTMANDA", 'C', 1) }, t => { t.Put("NUMMER", "01"); t.Put("HAUPTMANDA", "J"); });
			List<string> listMeldungen = new List<string>();
			bool bFertig = false;
			// The variable is declared before it is assigned so the lambda can register itself
			// again.
			Action<Form> schliesse = null;
			// Each call handles one message box. It reads the box's private msgbox_text by
			// reflection, closes the box, and registers itself again, so every box of the run is
			// collected in order until bFertig is set.
			schliesse = f =>
			{
				listMeldungen.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f));
				f.Close();
				Bediener.Bediene(g => !bFertig && g.GetType().Name == "MessageBoxForm", schliesse);
			};
			Bediener.Bediene(f => !bFertig && f.GetType().Name == "MessageBoxForm", schliesse);

			// In interactive mode with no log, the warning for article 000102 is expected first,
			// followed by "OK!".
			Sonderprogramme.pruefeGTIN_GrAnf_GrEnd(false, null);
			bFertig = true;

			Assert.Equal(new[] { "Für Artikel 000102 ist weder in \"MANPRGR\" noch in \"PREISGRP\" ein Größenbereich hinterlegt. Die GTIN 4006381333948 (Größe 02) wird nicht geprüft.", "OK!" },
				listMeldungen);
		}

		/// <summary>
		/// Answers the save dialog with strDatei. Mono's dialog opens in the folder it saved from
		/// last, and stops at a box of its own when that folder (an earlier test's) is gone, so it
		/// is pointed at the temp folder first.
		/// </summary>
		private static void SpeichereUnter(string strDatei)
		{
			// The type and method are looked up by reflection. The null-conditional calls make
			// this a no-op on a runtime without MWFConfig.
			typeof(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")?.GetMethod("SetValue", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
				?.Invoke(null, new object[] { "FileDialog", "LastFolder", Path.GetTempPath() });
			Bediener.Bediene(f => f.GetType().Name == "DialogForm", f =>
			{
				// The file-name field is taken to be the first ComboBox in DropDown style anywhere
				// in the dialog.
				ComboBox cbName = Alle<ComboBox>(f).First(c => c.DropDownStyle == ComboBoxStyle.DropDown);
				cbName.Text = strDatei;
				// Ampersands are removed before comparing, so a mnemonic in "&Save" still matches.
				Alle<Button>(f).First(b => b.Text.Replace("&", "") == "Save").PerformClick();
			});
		}

		[Fact]
		public void WarengruppenUmstellungBrichtBeiDefekterTabelleAb()
		{
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 13), F("WARGRP", 'C', 4) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "123-45-67890"); t.Put("WARGRP", "123"); });
			File.Move(m_strDbf + "ARTIKEL.dbf", m_strDbf + "ARTIKEL.DBF");
			// the next table in turn is there but damaged
			File.WriteAllText(m_strDbf + "EAS2WG.DBF", "kein dBase");
			// ARTIKNR.MEM holds the article-number mask that must survive the abort unchanged.
			SchreibeMem(m_strDbf + "ARTIKNR.MEM", new Dictionary<string, string> { { "A_MASKE", "999-99-99999" } });
			SchreibeMem(m_strDbf + "SYSTEM.MEM", new Dictionary<string, string> { { "P_WAEHR", "EUR" } });
			int iMeldungen = 0;
			bool bFertig = false;
			Action<Form> schliesse = null;
			// This counts every message box of the run by closing each one and registering again.
			// The assert below expects exactly one box.
			schliesse = f => { iMeldungen++; f.Close(); Bediener.Bediene(g => !bFertig && g.GetType().Name == "MessageBoxForm", schliesse); };
			Bediener.Bediene(f => !bFertig && f.GetType().Name == "MessageBoxForm", schliesse);

			// A return of -1 is expected when the damaged EAS2WG table stops the run.
			int iErgebnis = Sonderprogramme.cyvimex_WG4();
			bFertig = true;

			// the abort is reported once, and the article numbers keep their 3-digit mask
			Assert.Equal(-1, iErgebnis);
			Assert.Equal(1, iMeldungen);
			Assert.Equal("999-99-99999", DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE"));
		}

		/// <summary>
		/// Walks the control tree depth-first, yielding each control of type T before searching its
		/// children. This also finds a T nested inside another T.
		/// </summary>
		private static IEnumerable<T> Alle<T>(Control c) where T : Control
		{
			foreach (Control k in c.Controls)
			{
				if (k is T t)
					yield return t;
				foreach (T u in Alle<T>(k))
					yield return u;
			}
		}

		[Fact]
		public void UnbekanntesProgrammWirdOhneDialogGemeldet()
		{
			// Standard error is redirected so the entry point's message can be read. The old
			// writer is restored in finally, even if Invoke throws.
			StringWriter swFehler = new StringWriter();
			TextWriter twAlt = Console.Error;
			Console.SetError(swFehler);
			int iErgebnis;
			try
			{
				// Main is invoked with one string[] argument wrapped in the object array. The cast
				// relies on Main returning an int.
				iErgebnis = (int)typeof(Sonderprogramme).Assembly.EntryPoint.Invoke(null, new object[] { new[] { "Summensaetze", "true" } });
			}
			finally
			{
				Console.SetError(twAlt);
			}

			// The unknown program name is expected to give -2 and a message on standard error,
			// with no dialog.
			Assert.Equal(-2, iErgebnis);
			Assert.Contains("Unbekanntes Programm: Summensaetze", swFehler.ToString());
		}
	}
}
