/*
 * Builds a temporary data folder for each test and makes it the working directory. Its netz.mem
 * points the table, user, workstation, memo and picture paths at the folder's subfolders. Each
 * test writes the tables, INI or .MEM files it needs, then checks branches and customers,
 * attribute catalogues and seasons, settings, the INI layers, rounding and the log table, or
 * exchange rates. Global collections are dropped at start and end, and once inside a test, so
 * cached objects are read from the files again.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.Collections;
using MiroRo.Kunden;
using MiroRo.Misc;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// 010's master data, attribute catalogues, settings, INI layer and global functions on a data
	/// folder in temp (netz.mem with a folder for tables, user, workstation and .MEM files).
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class StammdatenTests : IDisposable
	{
		/// <summary>
		/// Working directory before the constructor changes it; Dispose restores it.
		/// </summary>
		private readonly string m_strAlt = Environment.CurrentDirectory;
		private readonly string m_strOrdner;
		private readonly string m_strDbf, m_strUser, m_strArb, m_strMemo;

		public StammdatenTests()
		{
			// The GUID name keeps folders apart. xUnit builds a new instance, and so a new folder,
			// for each test.
			string d = m_strOrdner = Path.Combine(Path.GetTempPath(), "stammdaten-" + Guid.NewGuid().ToString("N"));
			m_strDbf = Path.Combine(d, "DBF") + "/";
			m_strUser = Path.Combine(d, "USER") + "/";
			m_strArb = Path.Combine(d, "ARB") + "/";
			m_strMemo = Path.Combine(d, "MEMO") + "/";
			foreach (string s in new[] { m_strDbf, m_strUser, m_strArb, m_strMemo })
				Directory.CreateDirectory(s);
			// N_SCHUH and N_BILDER point at the table folder too.
			SchreibeMem(Path.Combine(d, "netz.mem"), new Dictionary<string, string> { { "N_DBF", m_strDbf }, { "N_USER", m_strUser },
				{ "N_ARBPLATZ", m_strArb }, { "N_MEMO", m_strMemo }, { "N_SCHUH", m_strDbf }, { "N_BILDER", m_strDbf } });
			Environment.CurrentDirectory = d;
			// Drops collections cached by earlier tests, so lookups read this folder.
			AI_CollectionsBase.TerminateGlobalCollections();
		}

		public void Dispose()
		{
			AI_CollectionsBase.TerminateGlobalCollections();
			Environment.CurrentDirectory = m_strAlt;
			Directory.Delete(m_strOrdner, true);
		}

		[Fact]
		public void FilialenUndKundenWerdenGelistetGeladenUndGeaendert()
		{
			// Rows are stored as 003 before 001, so the sorted result below comes from the code
			// and not from row order.
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 3), F("IST_LAGER", 'C', 1) },
				t => { t.Put("NUMMER", "003"); t.Put("NAME1", "Wels"); t.Put("FIRMA", "01"); t.Put("IST_LAGER", "J"); },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Linz"); t.Put("FIRMA", "01"); t.Put("IST_LAGER", "N"); });
			// Company 01 maps to tenant 02, which is what getMandant of branch 003 returns.
			Tabelle(m_strDbf + "FIRMEN", new[] { F("NUMMER", 'C', 3), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "01"); t.Put("MANDANT", "02"); });
			// The same customer number exists in two tenants, so the tenant must be part of the
			// lookup.
			Tabelle(m_strDbf + "KUNDEN", new[] { F("MANDANT", 'C', 2), F("NUMMER", 'C', 6), F("NAME1", 'C', 30), F("NAME2", 'C', 30), F("GESPERRT", 'C', 1) },
				t => { t.Put("MANDANT", "01"); t.Put("NUMMER", "000012"); t.Put("NAME1", "Anna"); t.Put("NAME2", "Berger"); t.Put("GESPERRT", "J"); },
				t => { t.Put("MANDANT", "02"); t.Put("NUMMER", "000012"); t.Put("NAME1", "Otto"); });

			Assert.Equal(new[] { "001", "003" }, AI_Filiale.getObjList().Select(f => f.getNummer()));
			// With these arguments only 003 comes back, the branch with IST_LAGER J.
			Assert.Equal(new[] { "003" }, AI_Filiale.getObjList(AI_Filiale.SortModus.sort_nr, false, true).Select(f => f.getNummer()));
			// "3" finds branch 003, so short numbers are padded before the lookup.
			using (AI_Filiale fil = AI_Filiale.getObject("3"))
				Assert.Equal("02", fil.getMandant());

			using (AI_Kunde k = AI_Kunde.getObject("12", "01"))
			{
				Assert.True(k.istGueltig());
				Assert.Equal("Berger", k.getName2());
				Assert.True(k.getGesperrt());
				Assert.True(k.setName1("Eva"));
				Assert.True(k.setGesperrt(false));
			}
			// Dropping the cache makes the next getObject read the file, so the two changes must
			// have been written.
			AI_CollectionsBase.TerminateGlobalCollections();
			// The full number here and "12" above reach the same customer.
			using (AI_Kunde k = AI_Kunde.getObject("000012", "01"))
			{
				Assert.Equal("Eva", k.getName1());
				Assert.False(k.getGesperrt());
			}
			using (AI_Kunde k = AI_Kunde.getObject("12", "02"))
				Assert.Equal("Otto", k.getName1());
			// An unknown number gives an object that reports itself invalid.
			Assert.False(AI_Kunde.getObject("13", "01").istGueltig());
		}

		[Fact]
		public void KatalogHatBezeichnungUndSchalterAusDerAttributtabelle()
		{
			// KENNUNG holds each attribute's enum value. Weite has no row, and so reads as
			// inactive below.
			Tabelle(m_strDbf + "ARTATTRI", new[] { F("KENNUNG", 'N', 6), F("TEXT", 'C', 60), F("KURZ", 'C', 10), F("AKTIV", 'L', 1) },
				t => { t.Put("KENNUNG", (int)ARTIKEL_ATTRIBUTE.aaAttributNameSaison); t.Put("TEXT", "Saison"); t.Put("AKTIV", true); },
				t => { t.Put("KENNUNG", (int)ARTIKEL_ATTRIBUTE.aaAttributNameMat); t.Put("TEXT", "Obermaterial"); t.Put("AKTIV", false); });
			// Number 0 has no date range; rows are stored in the order 0, 2, 1.
			Tabelle(m_strDbf + "SAISONS", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30), F("VON", 'D', 8), F("BIS", 'D', 8) },
				t => { t.Put("NUMMER", 0); t.Put("TEXT", "laufende Saison"); },
				t => { t.Put("NUMMER", 2); t.Put("TEXT", "Winter"); t.PutDatum("VON", new DateTime(2025, 10, 1)); t.PutDatum("BIS", new DateTime(2026, 3, 31)); },
				t => { t.Put("NUMMER", 1); t.Put("TEXT", "Sommer"); t.PutDatum("VON", new DateTime(2025, 4, 1)); t.PutDatum("BIS", new DateTime(2025, 9, 30)); });

			Assert.Equal("Saison", AI_Saison.AttribText);
			Assert.True(AI_Saison.AttribAktiv);
			Assert.Equal("Obermaterial", AI_Material.AttribText);
			Assert.False(AI_Material.AttribAktiv);
			Assert.False(AI_Weite.AttribAktiv);
			// The list leaves out number 0 and sorts 1 before 2.
			Assert.Equal(new[] { 1, 2 }, AI_Saison.getObjList().Select(s => s.getNr()));
			Assert.Equal("Winter", AI_Saison.getText(2));
			using (AI_Saison s = AI_Saison.getObject(AI_Saison.AKTSAISON))
				Assert.Equal("laufende Saison", s.getText());
			// A day inside the second range gives 2. A day in no range gives int.MaxValue.
			Assert.Equal(2, AI_Saison.getSaison(new DateTime(2026, 1, 15)));
			Assert.Equal(int.MaxValue, AI_Saison.getSaison(new DateTime(2024, 1, 15)));
		}

		[Fact]
		public void EinstellungenKommenAusIhremSpeicher()
		{
			// The currency is stored in lowercase and is expected back as CHF.
			SchreibeMem(m_strMemo + "SYSTEM.MEM", new Dictionary<string, string> { { "P_WAEHR", "chf" } });
			File.WriteAllText(m_strUser + "global.ini", "[Einstellungen]\r\nReklTage=14\r\nVirtuellBestandVersand=1\r\n");

			Assert.Equal(14, AI_Einstellungen.ReklTage);
			Assert.True(AI_Einstellungen.VirtuellBestandVersand);
			Assert.False(AI_Einstellungen.VirtuellBestandOnlineWE);
			Assert.Equal("CHF", AI_Einstellungen.Waehrung);
		}

		/// <summary>
		/// Sequential layout of two ints makes Marshal.SizeOf 8 bytes, the size passed to the INI
		/// calls.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		private struct Fenster { public int Links, Oben; }

		[Fact]
		public void IniWirdJeBereichGeschriebenUndGelesen()
		{
			// Each layer writes the same section and key with its own value, so each read proves
			// that the layers are kept apart.
			Assert.True(MiroRoNET.SetIniApp("anwendung", "Test", "Wert"));
			Assert.Equal("anwendung", MiroRoNET.GetIniApp("Test", "Wert", ""));
			Assert.True(MiroRoNET.SetIniUserApp("benutzer", "Test", "Wert"));
			Assert.Equal("benutzer", MiroRoNET.GetIniUserApp("Test", "Wert", ""));
			Assert.True(MiroRoNET.SetIniArbApp("arbeitsplatz", "Test", "Wert"));
			Assert.Equal("arbeitsplatz", MiroRoNET.GetIniArbApp("Test", "Wert", ""));
			Assert.True(MiroRoNET.SetIniGlobal(42, "Test", "Wert"));
			Assert.Equal(42, MiroRoNET.GetIniGlobal("Test", "Wert", 0));

			// Writing the global value did not overwrite the workstation value.
			Assert.Equal("arbeitsplatz", MiroRoNET.GetIniArbApp("Test", "Wert", ""));
			// The global value lands in global.ini of the user folder.
			Assert.Contains("Wert=42", File.ReadAllText(m_strUser + "global.ini"));
			Assert.Single(Directory.GetFiles(m_strArb));

			// Boxed so the struct can be passed as ValueType. The read below writes into the box
			// gelesen, which is unboxed afterwards.
			object box = new Fenster { Links = 10, Oben = -3 };
			Assert.True(MiroRoNET.SetIniApp((ValueType)box, Marshal.SizeOf(typeof(Fenster)), "Test", "Fenster"));
			object gelesen = new Fenster();
			Assert.True(MiroRoNET.GetIniApp("Test", "Fenster", (ValueType)gelesen, Marshal.SizeOf(typeof(Fenster))));
			Assert.Equal(-3, ((Fenster)gelesen).Oben);
		}

		[Fact]
		public void FehlenderIniSchluesselGibtDenVorgabewert()
		{
			File.WriteAllText(m_strUser + "global.ini", "[Test]\r\nAnderer=5\r\n");
			// The key now exists only in the global INI and the application INI.
			Assert.True(MiroRoNET.SetIniApp("5", "Test", "Anderer"));

			Assert.Equal(7, MiroRoNET.GetIniGlobal("Test", "Fehlt", 7));
			Assert.Equal(1.5, MiroRoNET.GetIniGlobal("Test", "Fehlt", 1.5));
			// The key is missing at workstation level, so the default comes back. This read does
			// not fall back to the other layers.
			Assert.Equal("vorgabe", MiroRoNET.GetIniArbApp("Test", "Anderer", "vorgabe"));
			// The stored value "5" does not read back as the 8-byte struct, so the call returns
			// false.
			Assert.False(MiroRoNET.GetIniApp("Test", "Anderer", (ValueType)new Fenster(), Marshal.SizeOf(typeof(Fenster))));
		}

		[Fact]
		public void RundenProtokollUndDekade()
		{
			Tabelle(m_strDbf + "PROTOKOL", new[] { F("DATUM", 'D', 8), F("ZEIT", 'C', 8), F("IARTNR", 'C', 10), F("ARTIKELNR", 'C', 20),
				F("FILIALE", 'C', 3), F("ART", 'C', 20), F("INFO1", 'C', 60), F("INFO2", 'C', 60), F("INFO3", 'C', 60), F("INFO4", 'C', 60) });

			// Halves round away from zero. 1.005 is stored just below 1.005 in binary, yet it
			// gives 1.01, and -2.675 gives -2.68.
			Assert.Equal(1.01, AI_GlobalFnkt.AIRoundFrac(1.005));
			Assert.Equal(-2.68, AI_GlobalFnkt.AIRoundFrac(-2.675));
			// With 0 places, 2.5 gives 3 and not the even 2.
			Assert.Equal(3.0, AI_GlobalFnkt.AIRoundFrac(2.5, 0));
			// The sum is a half in the third place and gives 0.13.
			Assert.Equal(0.13, AI_GlobalFnkt.AIRoundFrac(0.1 + 0.025));
			using (AI_GlobalFnkt g = new AI_GlobalFnkt())
				Assert.Equal(2, g.MakeHisAltDekade(11));
			Assert.Equal("2", AI_GlobalFnkt.MakeTagToDekade("K"));
			Assert.Equal("3", AI_GlobalFnkt.MakeTagToDekade("3"));

			// 0 is the success result. The row is written with today's date, which is checked
			// below.
			Assert.Equal(0, AI_GlobalFnkt.SchreibeProtokollDBF("4711", "1234-56", "003", "WE"));
			using (DBDatei db = new DBDatei("PROTOKOL"))
			{
				// The table was created empty, so the first row is the new one.
				db.top();
				Assert.Equal("4711", db.GetTrim("IARTNR"));
				Assert.Equal("WE", db.GetTrim("ART"));
				Assert.Equal(DateTime.Today, db.GetDatum("DATUM"));
			}
		}

		[Fact]
		public void WaehrungskursGiltAbSeinemDatum()
		{
			// The EUR row has no date. CHF has two rates, each valid from its own date.
			Tabelle(m_strDbf + "WAEHRUNG", new[] { F("KURZ", 'C', 3), F("BEZEICH", 'C', 30), F("FAKTOR", 'N', 12, 6), F("DATUM", 'D', 8) },
				t => { t.Put("KURZ", "EUR"); t.Put("FAKTOR", 1.0); },
				t => { t.Put("KURZ", "CHF"); t.Put("FAKTOR", 1.05); t.PutDatum("DATUM", new DateTime(2025, 1, 1)); },
				t => { t.Put("KURZ", "CHF"); t.Put("FAKTOR", 1.10); t.PutDatum("DATUM", new DateTime(2025, 7, 1)); });

			// Before the later date the first rate applies, 100 × 1.05 = 105. After it, 100 × 1.10
			// = 110.
			Assert.Equal(105.0, AI_Waehrung.holeHausBetrag(new DateTime(2025, 3, 1), 100.0, "CHF", "EUR"));
			Assert.Equal(110.0, AI_Waehrung.holeHausBetrag(new DateTime(2025, 8, 1), 100.0, "CHF", "EUR"));
			// The reverse direction takes the inverse of the current rate, 1/1.10, compared to 9
			// decimals.
			Assert.Equal(1.0 / 1.10, AI_Waehrung.getWaehrKurs("EUR", "CHF", new DateTime(2025, 8, 1)), 9);
		}
	}
}
