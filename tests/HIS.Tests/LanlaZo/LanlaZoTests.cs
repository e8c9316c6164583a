/*
 * Runs the handheld exchange end to end on tables built in a temporary data folder, through the
 * real forms. The constructor builds the tables and then re-reads the process-wide maximum number
 * of sizes, and Dispose deletes GROESSEN and re-reads it again, so no test inherits another's size
 * count. Each test drives the master-data export, the stock-take count or the transfer import and
 * booking. It reaches private fields and click handlers by reflection, then checks the device
 * files and the tables record by record. One test starts a local vsftpd on a free port and sends
 * the same export and import over FTP instead of the device folder.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::HisGui.FTP;
using global::LanlaZo;
using global::LanlaZo.Inventur;
using global::LanlaZo.Umlagern;
using global::MiroRo.Filter;
using global::MiroRo.Inventur;
using global::MiroRo;
using global::MiroRo.Misc;
using Infragistics.Win.UltraWinGrid;
using TaldeVik;
using Xunit;
using HIS.Tests.HisGui;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.LanlaZo
{
	/// <summary>
	/// The handheld exchange (004): the master data put on the device's folder, a
	/// stock-take count, the transfers the device leaves in its folder imported, checked and
	/// booked. Branches 001 and 002, article 000100 (size run 7: 36-39) with 5 pieces of size 2 in
	/// branch 001; user 1 logged on. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class LanlaZoTests : global::HIS.Tests.HisGui.HisGuiOrdner
	{
		/// <summary>
		/// Folder "handheld" under the test folder. It is written into global.ini as DVZ_PPC, and
		/// the folder-based tests put and expect the device's files here.
		/// </summary>
		private readonly string m_strGeraet;

		public LanlaZoTests()
		{
			// The strings go in ten triples of table, name and key, such as WINVFIL, WINVFIL,
			// ID+FILIALE. WINVSICH and WINVAUFN get two triples each: one keyed by article before
			// branch, the other by branch before article.
			Dictio("ARTDAT", "ARTDAT", "IARTNR+FILIALE", "ARTIKEL", "IARTNR", "IARTNR", "WINVENT", "WINVENT", "ID", "WINVFIL", "WINVFIL", "ID+FILIALE",
				"WINVSICH", "WINVSICH", "ID+IARTNR+FILIALE", "WINVSICH", "WINVSFIL", "ID+FILIALE+IARTNR", "WINVAUFN", "WINVAUFN", "ID+IARTNR+FILIALE",
				"WINVAUFN", "WINVAUFL", "ID+FILIALE+IARTNR", "WINVBUCH", "WINVBUCH", "FILIALE+IARTNR+TIMESTAMP+SATZTYP", "PPCINV", "PPCINVID", "ID+FILIALE");
			Benutzer();
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 2), F("TYP", 'N', 1) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("FIRMA", "01"); }, t => { t.Put("NUMMER", "002"); t.Put("NAME1", "Nord"); t.Put("FIRMA", "01"); });
			// Size run 7 maps size index 1..4 to 36..39, so size index 2 shows as "37" in the
			// later GROESS_BEZ and grid checks.
			Tabelle(m_strDbf + "GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4) },
				t => { t.Put("GG", 7); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("LIEF_NR", 'C', 20), F("KAT_NR", 'C', 20), F("BEZEICH", 'C', 30) },
				t => { t.Put("IARTNR", "000100"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); t.Put("LIEF_NR", "AB-12"); t.Put("BEZEICH", "Halbschuh"); },
				t => { t.Put("IARTNR", "000200"); t.Put("ARTIKEL_NR", "12345678902"); t.Put("GROESS", 7); t.Put("BEZEICH", "Stiefel"); });
			// Article 000100 has 5 pieces of size index 2 in branch 001. Article 000200 has 1 of
			// index 1, but only in branch 002, so an export for branch 001 leaves that row out.
			FIELD4INFONet[] bestand = { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4), F("BGR2", 'N', 4), F("BGR3", 'N', 4), F("BGR4", 'N', 4) };
			Tabelle(m_strDbf + "ARTDAT", bestand, t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("BGR2", 5); },
				t => { t.Put("IARTNR", "000200"); t.Put("FILIALE", "002"); t.Put("BGR1", 1); });
			// Empty PPCINV. The stock-take count and the transfer import both append rows here,
			// and the tests read them back with Werte.
			Tabelle(m_strDbf + "PPCINV", new[] { F("ID", 'C', 5), F("FILIALE", 'C', 3), F("BUCHDAT", 'D', 8), F("ANFIL", 'C', 3), F("REGAL", 'C', 6), F("IARTNR", 'C', 6),
				F("ARTIKELNR", 'C', 20), F("GROESSE", 'N', 2), F("GROESS_BEZ", 'C', 5), F("MENGE", 'N', 5), F("DATUM", 'D', 8), F("ZEIT", 'C', 8), F("PERSONAL", 'C', 6) });
			// Passing true re-reads the size count with the GROESSEN table just written.
			using (AI_Einstellungen e = new AI_Einstellungen())
				e.getMaxGroesse(true);
			m_strGeraet = Path.Combine(m_strOrdner, "handheld");
			Directory.CreateDirectory(m_strGeraet);
			// DVZ_PPC points the exchange at the device folder, so export and import use
			// m_strGeraet unless FTP is chosen.
			File.WriteAllText(m_strDbf + "global.ini", "[LanlaZo]\r\nDVZ_PPC=" + m_strGeraet + "\r\n");
		}

		/// <summary>
		/// The process-wide number of sizes read again without GROESSEN, so the next test counts its own.
		/// </summary>
		public override void Dispose()
		{
			// The pattern GROESSEN.* deletes every file of the table, whatever its extension,
			// before the size count is read again.
			foreach (string strDatei in Directory.GetFiles(m_strDbf, "GROESSEN.*"))
				File.Delete(strDatei);
			using (AI_Einstellungen e = new AI_Einstellungen())
				e.getMaxGroesse(true);
			base.Dispose();
		}

		/// <summary>
		/// Opens the file shared, asserts the open returned 0, and collects one trimmed field from
		/// every record in file order. An empty table gives an empty list.
		/// </summary>
		private static List<string> Werte(string strDatei, string strFeld)
		{
			List<string> l = new List<string>();
			using (DBDatei d = new DBDatei())
			{
				Assert.Equal(0, d.Open(strDatei, DBDatei.SHARED));
				for (d.HISTop(); !d.eof(); d.HISSkip())
					l.Add(d.GetTrim(strFeld));
				d.close();
			}
			return l;
		}

		/// <summary>
		/// Reads a private instance field by name. If the field does not exist, GetField returns
		/// null and the call throws.
		/// </summary>
		private static T Feld<T>(object o, string strName) => (T)o.GetType().GetField(strName, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);

		/// <summary>
		/// Calls a private event handler with a null sender and EventArgs.Empty, as a button click
		/// would.
		/// </summary>
		private static void Klicke(object o, string strHandler) =>
			o.GetType().GetMethod(strHandler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, new object[] { null, EventArgs.Empty });

		/// <summary>
		/// Extra tables the master-data export reads, beyond those built in the constructor: one
		/// supplier, one price group for 000100 over sizes 1-4, and one EAN for size 02.
		/// </summary>
		private void Stammdaten()
		{
			Tabelle(m_strDbf + "LIEFERER", new[] { F("NUMMER", 'N', 5), F("NAME1", 'C', 30) }, t => { t.Put("NUMMER", 123); t.Put("NAME1", "Schuhfabrik"); });
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("VK1", 'N', 10, 2) },
				t => { t.Put("IARTNR", "000100"); t.Put("GRUPPE", "01"); t.Put("GRANF", 1); t.Put("GREND", 4); t.Put("VK1", 89.95); });
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) }, t => { t.Put("IARTNR", "000100"); t.Put("GROESSE", "02"); t.Put("CODE", "4006381333931"); });
		}

		[Fact]
		public void StammdatenWerdenInsVerzeichnisDesHandheldsKopiert()
		{
			Stammdaten();
			using (LanlaZoMainForm form = new LanlaZoMainForm())
			using (DatenExport export = new DatenExport())
			{
				// Builds the update files for branch 001 first; only then are they copied into the
				// device folder.
				Assert.True(export.erzeugeUpdates(form, "001"));
				Assert.True(export.kopiereDateien(form, m_strGeraet));
			}

			// Sorted by name, so the comparison with the expected 23 files does not depend on the
			// order the directory returns.
			string[] vstrDateien = Directory.GetFiles(m_strGeraet).Select(Path.GetFileName).OrderBy(s => s).ToArray();
			Assert.Equal(new[] { "artikel.dat", "artikel1.idx", "artikel2.idx", "bestand.dat", "bestand1.idx", "bestand2.idx", "ean_code.dat",
				"fabart1.idx", "fabart2.idx", "filialen.dat", "groess1.idx", "groess2.idx", "groessen.dat", "iartnr1.idx", "iartnr2.idx",
				"katnr1.idx", "katnr2.idx", "liefer1.idx", "liefer2.idx", "lieferer.dat", "preisg1.idx", "preisg2.idx", "preisgrp.dat" }, vstrDateien);
			Assert.Equal(new List<string> { "000100", "000200" }, Werte(Path.Combine(m_strGeraet, "artikel.dat"), "IARTNR"));
			// The second article has no supplier number, so its LIEF_NR reads back empty.
			Assert.Equal(new List<string> { "AB-12", "" }, Werte(Path.Combine(m_strGeraet, "artikel.dat"), "LIEF_NR"));
			// Only branch 001's stock row reaches bestand.dat, with its 5 pieces of size index 2.
			Assert.Equal(new List<string> { "001" }, Werte(Path.Combine(m_strGeraet, "bestand.dat"), "FILIALE"));
			Assert.Equal(new List<string> { "5" }, Werte(Path.Combine(m_strGeraet, "bestand.dat"), "BGR2"));

			using (DBDatei d = new DBDatei())
			{
				Assert.Equal(0, d.Open(Path.Combine(m_strGeraet, "artikel.dat"), DBDatei.SHARED));
				// In the order of iartnr2.idx, 000200 comes first, although artikel.dat holds
				// 000100 first.
				Assert.Equal(0, d.OpenIndex(Path.Combine(m_strGeraet, "iartnr2.idx")));
				d.select(Path.Combine(m_strGeraet, "iartnr2.idx"));
				d.HISTop();
				Assert.Equal("000200", d.GetTrim("IARTNR"));
				d.close();
			}
		}

		[Fact]
		public void InventurAufnahmeWirdGezaehlt()
		{
			// Filter 1 exists but has no elements.
			Tabelle(m_strDbf + "FILTER", new[] { F("ID", 'N', 6), F("ODER", 'L', 1) }, t => t.Put("ID", 1));
			Tabelle(m_strDbf + "FILTELEM", new[] { F("ID", 'N', 6), F("INFOTYP", 'C', 3), F("TYP", 'C', 1), F("KENNUNG", 'C', 1), F("LFDNR", 'N', 3), F("ATTRIBUT", 'C', 20), F("PROPID", 'C', 4) });
			Tabelle(m_strDbf + "WINVENT", new[] { F("ID", 'C', 5), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("STICHTAG", 'D', 8), F("BESTDATUM", 'D', 8),
				F("FILTERID", 'C', 6), F("LASTUSER", 'C', 4), F("VERSION", 'N', 5, 1) });
			Tabelle(m_strDbf + "WINVFIL", new[] { F("ID", 'C', 5), F("FILIALE", 'C', 3), F("ANGELEGT", 'D', 8), F("ABGLEICH", 'D', 8), F("STORNO", 'D', 8),
				F("DIFFDRUCK", 'D', 8), F("ANZSOLL", 'N', 8), F("ANZIST", 'N', 8) });
			FIELD4INFONet[] inv = { F("ID", 'C', 5), F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("MANUELL", 'N', 1), F("BGR1", 'N', 5), F("BGR2", 'N', 5), F("BGR3", 'N', 5), F("BGR4", 'N', 5) };
			Tabelle(m_strDbf + "WINVSICH", inv);
			Tabelle(m_strDbf + "WINVAUFN", inv);
			Tabelle(m_strDbf + "WINVBUCH", new[] { F("INV_ID", 'C', 5), F("FILIALE", 'C', 3), F("IARTNR", 'C', 6), F("TIMESTAMP", 'C', 12), F("SATZTYP", 'C', 1) });
			Tabelle(m_strDbf + "LAUFDET", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GROESSE", 'N', 2), F("MENGE", 'N', 4), F("ERL_DATUM", 'D', 8) });
			Tabelle(m_strDbf + "BKORRPRT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("DATUM", 'D', 8), F("UHRZEIT", 'C', 8), F("ART", 'N', 2), F("GRUND", 'C', 30) });
			using (AI_Inventur inventur = new AI_Inventur())
			{
				inventur.setName("Jahresinventur", false);
				inventur.setStichtag(new DateTime(2024, 12, 31), false);
				inventur.setFilterId(1, false);
				// insert returns the new inventory's number, 1, stored as ID "00001".
				Assert.Equal(1, inventur.insert());
				AI_Filter.FILTER artikel = new AI_Filter.FILTER { m_rfStrIArtNr = "000100", m_rfStrArtikNr = "12345678901" };
				// Saves the stock of article 000100 in branch 001 as of the key date.
				Assert.True(inventur.sichereBestand(new[] { "001" }, new[] { artikel }, new DateTime(2024, 12, 31), null));
			}
			using (DBDatei fil = new DBDatei("WINVFIL"))
			{
				fil.select("WINVFIL");
				// The key "00001002" is inventory 00001 followed by branch 002, matching the
				// ID+FILIALE order of WINVFIL. The seek must find that record before ABGLEICH can
				// be set.
				Assert.Equal(0, fil.HISSeek("00001002"));
				fil.HISLock();
				fil.PutDatum("ABGLEICH", new DateTime(2025, 1, 2));
				fil.unlock();
			}

			// Loads inventory 1 again. It must be assigned to m_rfInventur before erfasseAufnahme
			// is called.
			using (AI_Inventur inventur = new AI_Inventur(1))
			using (PPCInventur ppcInventur = new PPCInventur())
			{
				ppcInventur.m_rfInventur = inventur;
				string strFehler = "";
				// Two counts of the same article and size index 2 on shelves 12 and 14, with 3 and
				// 1 pieces. getAufnahmen adds them into the second of four size slots for branch
				// 001: 3 + 1 = 4.
				Assert.True(ppcInventur.erfasseAufnahme("001", "12", "000100", 2, 3, ref strFehler), strFehler);
				Assert.True(ppcInventur.erfasseAufnahme("001", "14", "000100", 2, 1, ref strFehler), strFehler);
				Assert.Equal(new[] { 0, 4, 0, 0 }, (int[])inventur.getAufnahmen("000100")["001"]);
				// branch 002 is reconciled already: its count is refused
				Assert.False(ppcInventur.erfasseAufnahme("002", "1", "000100", 1, 1, ref strFehler));
			}
			// One PPCINV row per accepted count, in call order. Both rows carry inventory 00001
			// and size "37", and the refused count for branch 002 left no row.
			Assert.Equal(new List<string> { "12", "14" }, Werte(m_strDbf + "PPCINV", "REGAL"));
			Assert.Equal(new List<string> { "00001", "00001" }, Werte(m_strDbf + "PPCINV", "ID"));
			Assert.Equal(new List<string> { "37", "37" }, Werte(m_strDbf + "PPCINV", "GROESS_BEZ"));
			Assert.Equal(DateTime.Today.ToString("yyyyMMdd"), Werte(m_strDbf + "PPCINV", "BUCHDAT")[0]);
		}

		/// <summary>
		/// Empty transfer header, position and request tables that the transfer booking writes
		/// into.
		/// </summary>
		private void Transfertabellen()
		{
			Tabelle(m_strDbf + "WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("ART", 'C', 2), F("STATUS", 'C', 2), F("VONFIL", 'C', 3), F("ANFIL", 'C', 3),
				F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4), F("LIEF_DRUCK", 'L', 1) });
			Tabelle(m_strDbf + "WV_POS", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE_SOLL", 'N', 5), F("MENGE_IST", 'N', 5),
				F("ERLEDIGT", 'D', 8), F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4) });
			Tabelle(m_strDbf + "WV_ANFOR", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("KONTROLLNR", 'C', 12), F("MENGE", 'N', 5),
				F("ABDATUM", 'D', 8), F("ABZEIT", 'C', 4), F("ANDATUM", 'D', 8), F("ANZEIT", 'C', 4) });
		}

		/// <summary>
		/// Scans ARTDAT in file order for article 000100 in the given branch and returns that row's
		/// BGR field for the size index. It returns 0 when no row exists.
		/// </summary>
		private int Bestand(string strFiliale, int iGroesse)
		{
			using (DBDatei d = new DBDatei("ARTDAT"))
			{
				d.select();
				for (d.HISTop(); !d.eof(); d.HISSkip())
					if (d.GetTrim("IARTNR") == "000100" && d.GetTrim("FILIALE") == strFiliale)
						return d.GetInt("BGR" + iGroesse);
			}
			return 0;
		}

		[Fact]
		public void UmlagerungVomHandheldWirdImportiertGeprueftUndGebucht()
		{
			Transfertabellen();
			// One transfer line: from branch 001 to 002, article 100, size index 2, 3 pieces, with
			// a date and a time.
			File.WriteAllLines(Path.Combine(m_strGeraet, "UMLAGER.TXT"), new[] { "001;002;100;2;3;20250310;091500" });
			using (PPCUmlagerMain form = new PPCUmlagerMain())
			{
				form.Show();
				// Private PPCUmlager of the shown form. Its data-set tables are refreshed before
				// the import fills them.
				PPCUmlager umlager = Feld<PPCUmlager>(form, "m_rfUmlager");
				umlager.refreshDataSetTables();
				// The import returns 1 for the one line read and deletes UMLAGER.TXT from the
				// device folder.
				Assert.Equal(1, umlager.importUmlagerdaten(form, true));
				Assert.False(File.Exists(Path.Combine(m_strGeraet, "UMLAGER.TXT")));

				// Both handlers run in this order before the grid is checked and booked.
				Klicke(form, "BtnInventurpuffer_Click");
				Klicke(form, "OnBtnSelAll_Click");
				UltraGrid grid = Feld<UltraGrid>(form, "m_DataGrid");
				// pruefeDaten returns 0 for the single line, and bucheDaten then returns 1.
				Assert.Equal(0, umlager.pruefeDaten(form, grid));
				Assert.Equal(1, umlager.bucheDaten(form, grid, true, false, false, false));

				// The first parent row's first child row shows size "37" and today's booking date
				// as dd.MM.yyyy. The parent row's Gebucht column holds the 3 pieces.
				UltraGridRow zeile = grid.Rows[0].ChildBands[0].Rows[0];
				Assert.Equal("37", zeile.Cells["Größe"].Value);
				Assert.Equal(DateTime.Today.ToString("dd.MM.yyyy"), zeile.Cells["Gebucht"].Value);
				Assert.Equal(3, grid.Rows[0].Cells["Gebucht"].Value);
			}
			// Branch 001 drops from 5 to 5 - 3 = 2. Branch 002 had no row for 000100, so a row
			// with 3 pieces now exists there.
			Assert.Equal(2, Bestand("001", 2));
			Assert.Equal(3, Bestand("002", 2));
			Assert.Equal(new List<string> { "UM" }, Werte(m_strDbf + "WV_KOPF", "ART"));
			// The PPCINV row written by the import carries today as its booking date.
			Assert.Equal(new List<string> { DateTime.Today.ToString("yyyyMMdd") }, Werte(m_strDbf + "PPCINV", "BUCHDAT"));
		}

		/// <summary>
		/// The main form's folder-or-FTP dialog (the button strKnopf): FTP chosen and its access
		/// entered in the FTP settings: anonymous on 127.0.0.1, passive, remote folder /handheld/.
		/// </summary>
		private static void WaehleFtp(LanlaZoMainForm form, string strKnopf, int iPort)
		{
			// The inner handler for frmFTPEinstellungen is registered before m_BtnFTP is clicked,
			// and the outer one before Klicke presses strKnopf. Each dialog is therefore filled as
			// it appears.
			Bediener.Bediene(f => f is PPCFolderOrFTP, f =>
			{
				Bediener.Control<RadioButton>(f, "m_radioButtonFTP").Checked = true;
				Bediener.Bediene(g => g is frmFTPEinstellungen, g =>
				{
					Bediener.Control<TextBox>(g, "txtServer").Text = "127.0.0.1";
					Bediener.Control<TextBox>(g, "txtAnmeldename").Text = "anonymous";
					Bediener.Control<TextBox>(g, "txtPasswort").Text = "his@";
					Bediener.Control<TextBox>(g, "txtPort").Text = iPort.ToString();
					Bediener.Control<TextBox>(g, "txtVerzeichnis1").Text = "/handheld/";
					Bediener.Control<CheckBox>(g, "chkPassiv").Checked = true;
					Bediener.Control<Button>(g, "btnOK").PerformClick();
				});
				// m_BtnFTP is clicked first, so the FTP access is entered before m_BtnOK closes
				// the choice dialog.
				Bediener.Control<Button>(f, "m_BtnFTP").PerformClick();
				Bediener.Control<Button>(f, "m_BtnOK").PerformClick();
			});
			Klicke(form, strKnopf);
		}

		[Fact]
		public void MitFtpGehenStammdatenAufDenServerUndUmlagerungenKommenVonIhm()
		{
			Stammdaten();
			Transfertabellen();
			// Debian's vsftpd on 127.0.0.1 as the handheld's FTP server: anonymous, writing into /handheld
			string strRoot = Path.Combine(m_strOrdner, "ftp"), strLeer = Path.Combine(m_strOrdner, "leer"), strServer = Path.Combine(strRoot, "handheld");
			Directory.CreateDirectory(strServer);
			Directory.CreateDirectory(strLeer);
			// The server's folder is given to the ftp user so anonymous uploads can write into it;
			// WaitForExit makes the ownership change finish before the server starts.
			Process.Start("chown", "ftp \"" + strServer + "\"").WaitForExit();
			int iPort = FreierPort();
			string strConf = Path.Combine(m_strOrdner, "vsftpd.conf");
			File.WriteAllText(strConf, string.Join("\n", "listen=YES", "listen_ipv6=NO", "listen_address=127.0.0.1", "listen_port=" + iPort,
				"background=NO", "anonymous_enable=YES", "local_enable=NO", "no_anon_password=YES", "anon_root=" + strRoot, "write_enable=YES",
				"anon_upload_enable=YES", "anon_other_write_enable=YES", "anon_umask=022", "secure_chroot_dir=" + strLeer, "pasv_enable=YES",
				"pasv_address=127.0.0.1", "pasv_min_port=25050", "pasv_max_port=25059", "seccomp_sandbox=NO", "xferlog_enable=NO", "connect_from_port_20=NO", ""));
			// FTP error messages are turned off for the run and turned on again in finally, even
			// when an assertion fails.
			AI_FTP.setShowErrorMsg(false);
			using (Process ftp = Process.Start(new ProcessStartInfo("/usr/sbin/vsftpd", strConf) { UseShellExecute = false, RedirectStandardError = true }))
			{
				try
				{
					// Polls up to 100 times, 100 ms apart (about 10 seconds), until the port
					// accepts a connection.
					for (int i = 0; i < 100 && !Lauscht(iPort); i++)
						System.Threading.Thread.Sleep(100);
					using (LanlaZoMainForm form = new LanlaZoMainForm())
					{
						form.Show();
						// Clicks BtnImportStammdaten_Click, then BtnStammdaten_Click, then
						// BtnExportAufnahmen_Click, each FTP-based step first getting the FTP
						// choice.
						WaehleFtp(form, "BtnImportStammdaten_Click", iPort);
						Klicke(form, "BtnStammdaten_Click");
						WaehleFtp(form, "BtnExportAufnahmen_Click", iPort);
					}
					string[] vstrAufDemServer = Directory.GetFiles(strServer).Select(Path.GetFileName).ToArray();
					// The server holds the same 23 files as the folder export, and the device
					// folder stays empty.
					Assert.Equal(23, vstrAufDemServer.Length);
					Assert.Contains("artikel.dat", vstrAufDemServer);
					Assert.Equal(new List<string> { "000100", "000200" }, Werte(Path.Combine(strServer, "artikel.dat"), "IARTNR"));
					Assert.Empty(Directory.GetFiles(m_strGeraet));

					// The transfer file is put on the server. The import fetches it, deletes it
					// there, and books branch 002 as ANFIL in PPCINV.
					File.WriteAllLines(Path.Combine(strServer, "UMLAGER.TXT"), new[] { "001;002;100;2;3;20250310;091500" });
					using (PPCUmlagerMain form = new PPCUmlagerMain())
					{
						form.Show();
						PPCUmlager umlager = Feld<PPCUmlager>(form, "m_rfUmlager");
						umlager.refreshDataSetTables();
						Assert.Equal(1, umlager.importUmlagerdaten(form, true));
					}
					Assert.False(File.Exists(Path.Combine(strServer, "UMLAGER.TXT")));
					Assert.Equal(new List<string> { "002" }, Werte(m_strDbf + "PPCINV", "ANFIL"));
				}
				finally
				{
					AI_FTP.setShowErrorMsg(true);
					ftp.Kill();
					ftp.WaitForExit(5000);
				}
			}
		}

		/// <summary>
		/// Returns true as soon as a TCP connection to the port succeeds, closing it at once, and
		/// false on a SocketException.
		/// </summary>
		private static bool Lauscht(int iPort)
		{
			try { using (new System.Net.Sockets.TcpClient("127.0.0.1", iPort)) return true; }
			catch (System.Net.Sockets.SocketException) { return false; }
		}

		[Fact]
		public void HandheldDateiMitDefektemSatzWirdNichtImportiert()
		{
			string strDatei = Path.Combine(m_strGeraet, "UMLAGER.TXT");
			// The second line has "drei" in the quantity field.
			File.WriteAllLines(strDatei, new[] { "001;002;100;2;3;20250310;091500", "001;002;100;2;drei;20250310;091600" });
			using (PPCUmlagerMain form = new PPCUmlagerMain())
				Assert.Equal(-5, Feld<PPCUmlager>(form, "m_rfUmlager").importUmlagerdaten(form, true));
			// The file stays in the device folder. Even the valid first line wrote no PPCINV row.
			Assert.True(File.Exists(strDatei));
			Assert.Empty(Werte(m_strDbf + "PPCINV", "IARTNR"));
		}
	}
}
