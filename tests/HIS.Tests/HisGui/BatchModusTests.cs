/*
 * Runs the batch window in auto mode against a temporary data folder and checks what its switches
 * do to the till sales in VERKFEHL. The constructor registers the index keys and builds every
 * master table a booking reads: branch, company, client, currency, staff, sizes, article and price
 * groups. It also leaves VERKAUF and VERKFRAB empty. Each test then creates VERKFEHL through
 * Verkaeufe, writes and runs a job file through Batch, and reads the table back through Verkfehl
 * as "ID+" or "ID-" strings. Verkaeufe must come before Batch, since the table only exists once it
 * has run.
 */
using System;
using System.IO;
using System.Linq;
using HisGui.BackOffice;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The batch runner in auto mode (HIS Batch &lt;file&gt;) works the job file's switches on the
	/// till sales imported into VERKFEHL. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class BatchModusTests : HisGuiOrdner
	{
		public BatchModusTests()
		{
			// The arguments run in threes: a table name, a tag name and a key expression over that
			// table's fields. That makes thirteen keys here, three of them on VERKFEHL and three
			// on VERKAUF.
			Dictio("VERKFEHL", "VERKFEHL", "JAHR+MONAT+TAG+FILIALE", "VERKFEHL", "VERKFEID", "ID", "VERKFRAB", "VERKFRAB", "ID",
				"VERKFEHL", "VERKFKBP", "KASSE+STR(NUMMER,8)+STR(POS,4)", "VERKAUF", "VERKDAT", "JAHR+MONAT+TAG", "VERKAUF", "VERKIDAT", "IARTNR+JAHR+MONAT+TAG",
				"VERKAUF", "VERK_ART", "IARTNR+GROESSE", "ARTDAT", "ARTDAT", "IARTNR+FILIALE", "PREISGRP", "PREISGRP", "IARTNR+GRUPPE",
				"MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE", "PERSONAL", "PERSONAL", "NUMMER", "ARTIKEL", "IARTNR", "IARTNR", "FIL_PREI", "FIL_PREI", "IARTNR+FILIALE+GRUPPE");
			// Logs on user 1 of client 01 through the base class, the same user number Batch
			// passes to the window.
			Benutzer();
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 2), F("TYP", 'N', 1) }, t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("FIRMA", "01"); });
			Tabelle(m_strDbf + "FIRMEN", new[] { F("NUMMER", 'C', 2), F("NAME1", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "01"); t.Put("MANDANT", "01"); });
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30), F("WAEHRUNG", 'C', 3), F("SPRACHE", 'C', 3), F("HAUPTMANDA", 'C', 1) },
				t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); t.Put("SPRACHE", "049"); t.Put("HAUPTMANDA", "J"); });
			// Sets the system currency to EUR, the same code as the client and every sale, while
			// the WAEHRUNG table stays empty.
			SchreibeMem(m_strDbf + "SYSTEM.MEM", new System.Collections.Generic.Dictionary<string, string> { { "P_WAEHR", "EUR" } });
			Tabelle(m_strDbf + "WAEHRUNG", new[] { F("KURZ", 'C', 3), F("BEZEICH", 'C', 30), F("FAKTOR", 'N', 12, 6), F("DATUM", 'D', 8) });
			Tabelle(m_strDbf + "SPRACHEN", new[] { F("NUMMER", 'C', 3), F("LANGUAGE", 'C', 3) }, t => { t.Put("NUMMER", "049"); t.Put("LANGUAGE", "049"); });
			// Till 001 of branch 001 is the KASSE and FILIALE that every row from Verkaeufe
			// carries.
			Tabelle(m_strDbf + "FILSTAT", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("NAME", 'C', 30), F("UEB_ART", 'C', 1) },
				t => { t.Put("KASSE", "001"); t.Put("FILIALE", "001"); t.Put("UEB_ART", "I"); });
			// Staff number 000012 is the seller and PERS_NR of each sale, so the lookup on the
			// PERSONAL key finds it.
			Tabelle(m_strDbf + "PERSONAL", new[] { F("NUMMER", 'C', 6), F("NACHNAME", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "000012"); t.Put("NACHNAME", "Berg"); t.Put("MANDANT", "01"); });
			Tabelle(m_strDbf + "KUNDEN", new[] { F("NUMMER", 'C', 6), F("NAME1", 'C', 30) });
			// Size group 7 holds two sizes, 36 and 37. The article below uses GROESS 7, and each
			// sale carries GROESSE "02" with text "37", which is the second of them.
			Tabelle(m_strDbf + "GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GGD1", 'C', 4), F("GGD2", 'C', 4) },
				t => { t.Put("GG", 7); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GGD1", "36"); t.Put("GGD2", "37"); });
			// The one article, 000101, whose ARTIKEL_NR equals the ARTIKELNR written into each
			// sale.
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("WARGRP", 'C', 4), F("ART", 'N', 2) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); t.Put("WARGRP", "1210"); t.Put("ART", 1); });
			// A single field layout is used for both PREISGRP and MANPRGR, so the same row can
			// fill each table.
			FIELD4INFONet[] preis = { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2),
				F("EK_PREIS", 'N', 10, 2), F("VK1", 'N', 10, 2), F("WAEHRUNG", 'C', 3), F("MEK_PREIS", 'N', 10, 2), F("MVK1", 'N', 10, 2), F("MWAEHRUNG", 'C', 3) };
			// Group 01 of article 000101 for client 01, with EK_PREIS 40.0 and VK1 99.95 in the
			// plain and the M-prefixed columns alike. 99.95 is also the ORG_PREIS and VKAKTIV
			// every sale carries.
			Action<DBDatei> gruppe = t => { t.Put("MANDANT", "01"); t.Put("IARTNR", "000101"); t.Put("GRUPPE", "01"); t.Put("GRANF", 1); t.Put("GREND", 2); t.Put("GRVON", 1);
				t.Put("GRBIS", 2); t.Put("EK_PREIS", 40.0); t.Put("VK1", 99.95); t.Put("WAEHRUNG", "EUR"); t.Put("MEK_PREIS", 40.0); t.Put("MVK1", 99.95); t.Put("MWAEHRUNG", "EUR"); };
			Tabelle(m_strDbf + "PREISGRP", preis, gruppe);
			Tabelle(m_strDbf + "MANPRGR", preis, gruppe);
			// Left empty, so there is no branch-level row for the article.
			Tabelle(m_strDbf + "FIL_PREI", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("VK1", 'N', 10, 2) });
			// One row for article 000101 at branch 001, with BGR2 set to 3 and BGR1 left at 0; the
			// sales are all of size position 02.
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 5), F("BGR2", 'N', 5) },
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("BGR2", 3); });
			Tabelle(m_strDbf + "VERKFRAB", new[] { F("ID", 'C', 8), F("ART", 'N', 2), F("GRUND", 'N', 3), F("BETRAG", 'N', 10, 2) });
			// Created without rows; the first test expects exactly one row here after the booking.
			Tabelle(m_strDbf + "VERKAUF", new[] { F("ID", 'C', 10), F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("JAHR", 'C', 4), F("MONAT", 'C', 2), F("TAG", 'C', 2),
				F("ZEIT", 'C', 5), F("FILIALE", 'C', 3), F("KASSE", 'C', 3), F("BELEGNR", 'N', 8), F("POS", 'N', 4), F("VERKAUFER", 'C', 6), F("KUND_NR", 'C', 6),
				F("PREIS", 'N', 10, 2), F("MPREIS", 'N', 10, 2), F("ORG_PREIS", 'N', 10, 2), F("VKAKTIV", 'N', 10, 2), F("RABATT", 'N', 10, 2), F("EKB", 'N', 10, 2),
				F("EKN", 'N', 10, 2), F("PRAEMIE", 'N', 8, 2), F("MPRAEMIE", 'N', 8, 2), F("PRAEM_KAS", 'N', 8, 2), F("KRED_KARTE", 'N', 2), F("REDGPOS", 'C', 6),
				F("REDGVORG", 'C', 6), F("ALT_FIL1", 'C', 3), F("GEBUCHT", 'L', 1), F("UMTAUSCH", 'L', 1), F("REKLAMIERT", 'L', 1), F("STORNO", 'L', 1) });
			// Uses the same "yesterday" as the sale dates in Verkaeufe, so the year written here
			// matches the sales' JAHR even on the first day of a year.
			File.WriteAllText(m_strDbf + "global.ini", "[Einstellungen]\r\nAbschlussJahr=" + DateTime.Today.AddDays(-1).Year + "\r\nAbschlussMonat=12\r\n");
		}

		/// <summary>
		/// The booking leaves the number of sizes of this GROESSEN in AI_Einstellungen's process-wide
		/// value; read again without the table it is 0, so the next test counts its own sizes.
		/// </summary>
		public override void Dispose()
		{
			// The pattern removes every file named GROESSEN, whatever its extension, so the
			// following read finds no size table at all.
			foreach (string strDatei in Directory.GetFiles(m_strDbf, "GROESSEN.*"))
				File.Delete(strDatei);
			// Passing true makes the read happen again; with the table gone, as the summary says,
			// this brings the process-wide count back to 0.
			using (global::MiroRo.Misc.AI_Einstellungen e = new global::MiroRo.Misc.AI_Einstellungen())
				e.getMaxGroesse(true);
			base.Dispose();
		}

		/// <summary>
		/// The till sales as the import leaves them in VERKFEHL: one sale each, booked or not, with its
		/// booking date.
		/// </summary>
		private void Verkaeufe(params (string strID, bool bGebucht, int iTageAlt)[] verkaeufe)
		{
			// Every sale is dated yesterday; only BUCHDAT changes with iTageAlt.
			DateTime dt = DateTime.Today.AddDays(-1);
			// Creates VERKFEHL again on each call with one row per tuple, in the order given.
			// Calling it with no tuples leaves an empty table.
			Tabelle(m_strDbf + "VERKFEHL", new[] { F("ID", 'C', 8), F("NUMMER", 'N', 8), F("IARTNR", 'C', 6), F("ARTIKELNR", 'C', 20), F("VERKAUFER", 'C', 6),
				F("FILIALE", 'C', 3), F("GROESSE", 'C', 2), F("O_GROESSE", 'C', 2), F("GROESSETXT", 'C', 8), F("O_GROESSET", 'C', 8), F("JAHR", 'C', 4),
				F("MONAT", 'C', 2), F("TAG", 'C', 2), F("KRED_KARTE", 'N', 2), F("FEHLER", 'N', 4), F("KUND_NR", 'C', 6), F("ANZ_BUCH", 'N', 3), F("GEBUCHT", 'L', 1),
				F("KASSE", 'C', 3), F("PERS_NR", 'C', 6), F("ALT_FIL1", 'C', 3), F("ALT_FIL2", 'C', 3), F("ZEIT", 'C', 5), F("REDGPOS", 'N', 3), F("REDGVORG", 'N', 3),
				F("POS", 'N', 4), F("RUECKNAHME", 'L', 1), F("RUECKGRUND", 'N', 3), F("RUECKGTEXT", 'C', 40), F("REKLA_KZ", 'N', 1), F("REKLAM_NR", 'C', 10),
				F("V_DATUM", 'D', 8), F("V_KASSE", 'C', 3), F("V_NUMMER", 'N', 8), F("V_POS", 'N', 4), F("V_FILIALE", 'C', 3), F("V_VERKAUFE", 'C', 6),
				F("VKSTORNO", 'N', 1), F("VERSION", 'N', 2), F("WAEHRUNG", 'C', 3), F("MWAEHRUNG", 'C', 3), F("PREIS", 'N', 10, 2), F("MPREIS", 'N', 10, 2),
				F("PRAEMIE", 'N', 8, 2), F("MPRAEMIE", 'N', 8, 2), F("ORG_PREIS", 'N', 10, 2), F("MORG_PREIS", 'N', 10, 2), F("EKN", 'N', 10, 2), F("MEKN", 'N', 10, 2),
				F("EKB", 'N', 10, 2), F("MEKB", 'N', 10, 2), F("VKAKTIV", 'N', 10, 2), F("MVKAKTIV", 'N', 10, 2), F("BUCHDAT", 'C', 8), F("BUCHZEIT", 'C', 6),
				F("ID_BUCH", 'C', 10) },
				verkaeufe.Select((v, i) => (Action<DBDatei>)(t =>
				{
					// NUMMER counts up from 1000042 by tuple position, so a call with three tuples
					// writes 1000042, 1000043 and 1000044.
					t.Put("ID", v.strID); t.Put("NUMMER", 1000042 + i); t.Put("IARTNR", "000101"); t.Put("ARTIKELNR", "12345678901"); t.Put("VERKAUFER", "000012");
					t.Put("FILIALE", "001"); t.Put("GROESSE", "02"); t.Put("GROESSETXT", "37"); t.Put("JAHR", dt.ToString("yyyy")); t.Put("MONAT", dt.ToString("MM"));
					t.Put("TAG", dt.ToString("dd")); t.Put("KASSE", "001"); t.Put("PERS_NR", "000012"); t.Put("ZEIT", "10:15"); t.Put("POS", 1); t.Put("WAEHRUNG", "EUR");
					// PREIS 89.95 is what was paid, against ORG_PREIS 99.95. The booking test
					// expects 89.95, not 99.95, to arrive in VERKAUF.
					t.Put("MWAEHRUNG", "EUR"); t.Put("PREIS", 89.95); t.Put("MPREIS", 89.95); t.Put("ORG_PREIS", 99.95); t.Put("MORG_PREIS", 99.95);
					t.Put("VKAKTIV", 99.95); t.Put("MVKAKTIV", 99.95); t.Put("GEBUCHT", v.bGebucht);
					// Only booked rows get a BUCHDAT, written as yyyyMMdd of today minus iTageAlt;
					// iTageAlt 10 gives ten days ago. Unbooked rows keep a blank BUCHDAT and
					// ignore iTageAlt.
					if (v.bGebucht)
						t.Put("BUCHDAT", DateTime.Today.AddDays(-v.iTageAlt).ToString("yyyyMMdd"));
				})).ToArray());
		}

		/// <summary>
		/// Runs the job file as HIS Batch does (auto mode, user 1) and waits until the window closes.
		/// </summary>
		private void Batch(params string[] zeilen)
		{
			// The job file goes to m_strOrdner, not the dbf folder, under a fixed name, so each
			// call overwrites the previous one. Every argument becomes one line.
			string strDatei = Path.Combine(m_strOrdner, "batch.txt");
			File.WriteAllLines(strDatei, zeilen);
			using (frmBatchModus frm = new frmBatchModus(true, strDatei, 1))
			{
				// Zero wait seconds at the end let the window close once the job is done, so
				// ShowDialog returns without anyone clicking.
				frm.setzeWarteSekundenEnde(0);
				frm.ShowDialog();
			}
		}

		/// <summary>
		/// Turns VERKFEHL into one string per live row, for example "00000002+" for a booked row or
		/// "00000003-" for an unbooked one.
		/// </summary>
		private string[] Verkfehl()
		{
			using (DBDatei d = new DBDatei("VERKFEHL"))
			{
				d.select();
				System.Collections.Generic.List<string> l = new System.Collections.Generic.List<string>();
				// Deleted records are skipped, so a row the deletion switch removed simply
				// vanishes from the result instead of showing a flag.
				for (d.HISTop(); !d.eof(); d.HISSkip())
					if (!d.deleted())
						l.Add(d.GetTrim("ID") + (d.GetBool("GEBUCHT") ? "+" : "-"));
				return l.ToArray();
			}
		}

		[Fact]
		public void BuchtDieImportiertenKassenverkaeufe()
		{
			Verkaeufe(("00000001", false, 0));

			// The "#" line sits before the switch, and the test still expects the booking, so that
			// line must not stop the switches after it.
			Batch("# Tagesabschluss", "/BUCHEVK");

			// After the booking the same row is still there, now flagged as booked.
			Assert.Equal(new[] { "00000001+" }, Verkfehl());
			using (DBDatei d = new DBDatei("VERKAUF"))
			{
				d.select();
				d.HISTop();
				// Exactly one VERKAUF row, carrying the sale's paid price 89.95 rather than its
				// ORG_PREIS.
				Assert.Equal(1, d.recCount());
				Assert.Equal("000101", d.GetTrim("IARTNR"));
				Assert.Equal(89.95, d.GetDouble("PREIS"));
			}
		}

		[Fact]
		public void LoeschtGebuchteImporteDieAelterSindAlsDieTage()
		{
			// Two booked rows, aged 10 and 2 days, and one unbooked row.
			Verkaeufe(("00000001", true, 10), ("00000002", true, 2), ("00000003", false, 0));

			Batch("/LOESCHIMPVK TAGE=5");

			// With TAGE=5, the 10-day row is older than the limit and is removed. The 2-day row
			// stays, and so does the unbooked one, whatever its age.
			Assert.Equal(new[] { "00000002+", "00000003-" }, Verkfehl());
		}

		[Fact]
		public void UnbekannterSchalterUndUnlesbareTageLoeschenNichts()
		{
			Verkaeufe(("00000001", true, 10), ("00000003", false, 0));

			// TAGE=x falls back to the 30 days of the settings, not to 0
			Batch("/LOESCHEALLES", "/LOESCHIMPVK TAGE=x");

			// The booked row is only ten days old, younger than the fallback, so both rows
			// survive. Had TAGE=x been read as 0, that row would have gone. The unknown switch
			// removes nothing either.
			Assert.Equal(new[] { "00000001+", "00000003-" }, Verkfehl());
		}
	}
}
