/*
 * Drives a stock-take on tables built in the DBF folder. The stock in ARTDAT is saved as a
 * snapshot, counted quantities are entered, the adjustment writes the counts into ARTDAT and can
 * be rolled back, and a valuation prices the saved stock and prints it. The constructor registers
 * the index tags and fills the base tables, with article 000101 in branch 001 holding 2, 3, 0 and
 * 1 pieces in BGR1 to BGR4. BewertungsTabellen adds the price and valuation tables only for the
 * tests that call it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using MiroRo.BrisaTia;
using MiroRo.Drucken;
using MiroRo.Filter;
using MiroRo.Inventur;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// A stock-take over its tables, its valuation and its prints.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class InventurTests : JobDaten
	{
		/// <summary>
		/// Appends the numeric fields BGR1 to BGR4 (width 5) after the given fields; with two
		/// fields passed the result has six, and BGR1 lands at index 2, the slot felder.Length + i
		/// - 1 for i = 1.
		/// </summary>
		private static FIELD4INFONet[] MitGroessen(params FIELD4INFONet[] felder)
		{
			FIELD4INFONet[] f = new FIELD4INFONet[felder.Length + 4];
			felder.CopyTo(f, 0);
			for (int i = 1; i <= 4; i++)
				f[felder.Length + i - 1] = F("BGR" + i, 'N', 5);
			return f;
		}

		/// <summary>
		/// Each Tag triple becomes a DICTIO record (table, tag, key expression), and the key
		/// expression decides the seek string, so ARTDAT keyed on IARTNR+FILIALE is found with
		/// "000101" followed by "001". WINVSICH, WINVAUFN and WINVBUCH each get two tags over the
		/// same fields in another order.
		/// </summary>
		public InventurTests() : base(Tag("WINVENT", "WINVENT", "ID"), Tag("WINVFIL", "WINVFIL", "ID+FILIALE"),
			Tag("WINVSICH", "WINVSICH", "ID+IARTNR+FILIALE"), Tag("WINVSICH", "WINVSFIL", "ID+FILIALE+IARTNR"),
			Tag("WINVAUFN", "WINVAUFN", "ID+IARTNR+FILIALE"), Tag("WINVAUFN", "WINVAUFL", "ID+FILIALE+IARTNR"),
			Tag("WINVBUCH", "WINVBUCH", "FILIALE+IARTNR+TIMESTAMP+SATZTYP"), Tag("WINVBUCH", "WINVBUID", "INV_ID+FILIALE+IARTNR+TIMESTAMP+SATZTYP"),
			Tag("ARTDAT", "ARTDAT", "IARTNR+FILIALE"), Tag("WINVBLST", "WINVBLST", "ID"), Tag("WINVBEST", "WINVBEST", "ID+IARTNR+FILIALE"),
			Tag("WINVBPRT", "WINVBPRT", "ID+STR(LFDNR,6)"), Tag("WINVPRLT", "WINVPRLT", "ID"), Tag("WINVABWE", "WINVABWE", "ID+INFOTYP+STR(KENNUNG,6)"),
			Tag("WINVBWRT", "WINVBWRT", "ID"), Tag("WINVARTI", "WINVARTI", "ID+IARTNR"), Tag("PREISGRP", "PREISGRP", "IARTNR+GRUPPE"),
			Tag("MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE"), Tag("RV_REKLA", "RV_DATUM", "DTOS(ERFDAT)"), Tag("RV_FIL", "RV_FIL", "REKLAM_NR+FILIALE"))
		{
			// FILIALEN and FIRMEN tie branch 001 to company 01 and MANDANT 01; ARTIKEL ties the
			// article to size group 7, whose GROESSEN row names sizes 36 to 39.
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 2) }, t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("FIRMA", "01"); });
			Tab("FIRMEN", new[] { F("NUMMER", 'C', 2), F("NAME1", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "01"); t.Put("MANDANT", "01"); });
			Tab("GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4) },
				t => { t.Put("GG", 7); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("WARGRP", 'C', 4) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); t.Put("WARGRP", "1210"); });
			// The stock row the tests adjust: BGR1 2, BGR2 3, BGR3 left at 0, BGR4 1, six pieces
			// in all.
			Tab("ARTDAT", MitGroessen(F("IARTNR", 'C', 6), F("FILIALE", 'C', 3)),
				t => { t.Put("IARTNR", "000101"); t.Put("FILIALE", "001"); t.Put("BGR1", 2); t.Put("BGR2", 3); t.Put("BGR4", 1); });
			Tab("LAUFDET", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GROESSE", 'N', 2), F("MENGE", 'N', 4), F("ERL_DATUM", 'D', 8) });
			// FILTER record 1 is the id passed to every setFilterId call below; FILTELEM stays
			// empty.
			Tab("FILTER", new[] { F("ID", 'N', 6), F("ODER", 'L', 1) }, t => t.Put("ID", 1));
			Tab("FILTELEM", new[] { F("ID", 'N', 6), F("INFOTYP", 'C', 3), F("TYP", 'C', 1), F("KENNUNG", 'C', 1), F("LFDNR", 'N', 3), F("ATTRIBUT", 'C', 20), F("PROPID", 'C', 4) });
			// The inventory tables start empty, so the first insert in a test yields id 1, as
			// asserted below.
			Tab("WINVENT", new[] { F("ID", 'C', 5), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("STICHTAG", 'D', 8), F("BESTDATUM", 'D', 8),
				F("FILTERID", 'C', 6), F("LASTUSER", 'C', 4), F("VERSION", 'N', 5, 1) });
			Tab("WINVFIL", new[] { F("ID", 'C', 5), F("FILIALE", 'C', 3), F("ANGELEGT", 'D', 8), F("ABGLEICH", 'D', 8), F("STORNO", 'D', 8),
				F("DIFFDRUCK", 'D', 8), F("ANZSOLL", 'N', 8), F("ANZIST", 'N', 8) });
			Tab("WINVSICH", MitGroessen(F("ID", 'C', 5), F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("MANUELL", 'N', 1)));
			Tab("WINVAUFN", MitGroessen(F("ID", 'C', 5), F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("MANUELL", 'N', 1)));
			Tab("WINVBUCH", MitGroessen(F("INV_ID", 'C', 5), F("FILIALE", 'C', 3), F("IARTNR", 'C', 6), F("TIMESTAMP", 'C', 12), F("SATZTYP", 'C', 1)));
			Tab("BKORRPRT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("DATUM", 'D', 8), F("UHRZEIT", 'C', 8), F("ART", 'N', 2), F("GRUND", 'C', 30) });
		}

		/// <summary>
		/// Adds the global INI and the tables the valuation and the prints read. It sets up MANDANT
		/// 01 with HAUPTMANDA "J" and EUR, and price group 01 for article 000101 over sizes 1 to 4
		/// with EK_PREIS 40.0 and VK1 99.95. The same row is repeated in MANPRGR under MANDANT 01,
		/// and the valuation tables are left empty.
		/// </summary>
		private void BewertungsTabellen()
		{
			File.WriteAllText(Dbf + "global.ini", "[Einstellungen]\r\nSumZeiFIL=999\r\n[WINDRUCK]\r\nPDFAnzeige=/bin/true\r\n");
			Tab("MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30), F("WAEHRUNG", 'C', 3), F("HAUPTMANDA", 'C', 1) },
				t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); t.Put("HAUPTMANDA", "J"); });
			Tab("ARTI_ART", new[] { F("TEXT", 'C', 30), F("MWST", 'N', 1) }, t => { t.Put("TEXT", "Schuhe"); t.Put("MWST", 1); });
			Tab("SAISONS", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30), F("VON", 'D', 8), F("BIS", 'D', 8) });
			FIELD4INFONet[] preis = { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2),
				F("EK_PREIS", 'N', 10, 2), F("VK1", 'N', 10, 2), F("MISCHEKB", 'N', 10, 2), F("MISCHEKN", 'N', 10, 2), F("PR_AKTIV", 'C', 3), F("WAEHRUNG", 'C', 3) };
			Action<DBDatei> gruppe = t => { t.Put("IARTNR", "000101"); t.Put("GRUPPE", "01"); t.Put("GRANF", 1); t.Put("GREND", 4); t.Put("GRVON", 1); t.Put("GRBIS", 4);
				t.Put("EK_PREIS", 40.0); t.Put("VK1", 99.95); t.Put("WAEHRUNG", "EUR"); };
			Tab("PREISGRP", preis, gruppe);
			// MANPRGR has the PREISGRP fields behind a leading MANDANT field, and its record runs
			// the same gruppe action after setting MANDANT.
			FIELD4INFONet[] man = new FIELD4INFONet[preis.Length + 1];
			man[0] = F("MANDANT", 'C', 2);
			preis.CopyTo(man, 1);
			Tab("MANPRGR", man, t => { t.Put("MANDANT", "01"); gruppe(t); });
			Tab("FIL_PREI", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("VK1", 'N', 10, 2), F("PR_AKTIV", 'C', 3), F("WAEHRUNG", 'C', 3) });
			// Two WARGRP records, "1" and "12"; the article's WARGRP is "1210".
			Tab("WARGRP", new[] { F("NUMMER", 'C', 4), F("TEXT", 'C', 30) }, t => { t.Put("NUMMER", "1"); t.Put("TEXT", "Schuhe"); },
				t => { t.Put("NUMMER", "12"); t.Put("TEXT", "Damenschuhe"); });
			Tab("FARBEN", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 30) });
			Tab("LIEFERER", new[] { F("NUMMER", 'C', 5), F("NAME1", 'C', 30) });
			Tab("ARTATTRI", new[] { F("KENNUNG", 'N', 6), F("TEXT", 'C', 60), F("KURZ", 'C', 10), F("AKTIV", 'L', 1) });
			Tab("WAEHRUNG", new[] { F("NUMMER", 'C', 3), F("TEXT", 'C', 30), F("FAKTOR", 'N', 12, 6), F("DATUM", 'D', 8) });
			Tab("WINVBLST", new[] { F("ID", 'C', 5), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("BESTDATUM", 'D', 8), F("STICHTAG", 'D', 8), F("LASTUSER", 'C', 4) });
			Tab("WINVBEST", MitGroessen(F("ID", 'C', 5), F("IARTNR", 'C', 6), F("FILIALE", 'C', 3)));
			Tab("WINVBPRT", MitGroessen(F("ID", 'C', 5), F("LFDNR", 'N', 6), F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("DATUM", 'D', 8), F("ZEIT", 'C', 8),
				F("VORGANG", 'C', 2), F("REFERENZ", 'C', 20)));
			Tab("WINVPRLT", new[] { F("ID", 'C', 5), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("PARAMDATUM", 'D', 8), F("STICHTAG", 'D', 8), F("LASTUSER", 'C', 4) });
			Tab("WINVABWE", new[] { F("ID", 'C', 5), F("INFOTYP", 'C', 3), F("KENNUNG", 'N', 6), F("ATTRIBUT", 'N', 6), F("ABWERTUNG", 'N', 8, 2), F("MAXIMUM", 'N', 8, 2) });
			Tab("WINVBWRT", new[] { F("ID", 'C', 5), F("NAME", 'C', 30), F("TEXT", 'C', 60), F("BWRTDATUM", 'D', 8), F("STICHTAG", 'D', 8), F("FILTERID", 'C', 6),
				F("BEST_ID", 'C', 5), F("PREIS_ID", 'C', 5), F("PARAM_ID", 'C', 5), F("ARTI_EINZL", 'L', 1), F("LASTUSER", 'C', 4) });
			Tab("WINVARTI", new[] { F("ID", 'C', 5), F("IARTNR", 'C', 6), F("ABWERTUNG", 'N', 8, 2) });
			Tab("RV_REKLA", new[] { F("REKLAM_NR", 'C', 10), F("IARTNR", 'C', 6), F("UML_FIL", 'C', 3), F("STATUS", 'N', 2), F("ERFDAT", 'D', 8), F("ERLED_DAT", 'D', 8), F("BESTANDMIN", 'L', 1) });
			Tab("RV_FIL", new[] { F("REKLAM_NR", 'C', 10), F("FILIALE", 'C', 3), F("GR1", 'N', 3), F("GR2", 'N', 3), F("GR3", 'N', 3), F("GR4", 'N', 3) });
		}

		[Fact]
		public void BewertungseinstellungenListenDieSignale()
		{
			BewertungsTabellen();
			Tab("SIGNALE", new[] { F("NUMMER", 'C', 3), F("TEXT", 'C', 30) }, t => { t.Put("NUMMER", "5"); t.Put("TEXT", "Auslauf"); });
			string strTemp = Dbf + "druck/";
			Directory.CreateDirectory(strTemp);
			using (AI_InvParam param = new AI_InvParam())
			{
				param.setName("Signale", false);
				param.insert();
				// One signal, number 5, with 20 percent; its text "Auslauf" exists only in
				// SIGNALE.
				Assert.True(param.setSignaleParam(new[] { new AI_InvParam.structSignale { m_strNr = "5", m_dProzent = 20 } }));

				// The settings print leaves its table AUSW201 in the druck folder given here,
				// which is read back below.
				Assert.True(AI_InvParam.druckeBewertungseinstellungen(param, strTemp));
			}
			using (DBDatei d = new DBDatei())
			{
				Assert.Equal(0, d.OpenDatei("druck/AUSW201"));
				d.select();
				List<string> signale = new List<string>();
				// Only rows with POS "11" are collected, each joining number, text and percent.
				// The single signal thus yields "5|Auslauf|20", combining the SIGNALE text with
				// the parameter's percentage.
				for (d.HISTop(); !d.eof(); d.HISSkip())
					if (d.GetTrim("POS") == "11")
						signale.Add(d.GetTrim("NR") + "|" + d.GetTrim("BEZEICH") + "|" + d.GetDouble("PROZ1"));
				d.close();
				Assert.Equal(new[] { "5|Auslauf|20" }, signale);
			}
		}

		[Fact]
		public void BestandWirdBewertet()
		{
			BewertungsTabellen();
			int iBest, iParam;
			using (AI_InvBewBestand best = new AI_InvBewBestand())
			{
				best.setName("Bestand 2024", false);
				iBest = best.insert();
				Assert.Equal(0, best.sichereBestand(new DateTime(2024, 12, 31), null));
			}
			using (AI_InvParam param = new AI_InvParam())
			{
				param.setName("Standard", false);
				iParam = param.insert();
			}
			List<AI_InvBewertung.ArtikelBewertung> werte = new List<AI_InvBewertung.ArtikelBewertung>();
			using (AI_InvBewertung bew = new AI_InvBewertung())
			{
				bew.setName("Bewertung 2024", false);
				bew.setStichtag(new DateTime(2024, 12, 31), false);
				// The valuation links filter 1 with the stock snapshot iBest and the parameter set
				// iParam inserted above.
				bew.setFilterId(1, false);
				bew.setBestId(iBest, false);
				bew.setParamId(iParam, false);
				Assert.True(bew.insert() > 0);
				// Each valued article arrives through this event, so the single entry checked
				// below comes from this handler.
				bew.EventArtikelBewertet += (o, e) => werte.Add(e.m_Artikelwerte);
				using (AI_DruckInventur druck = new AI_DruckInventur())
				{
					Assert.True(bew.bewerteBestand(false, druck, null));
					Assert.True(druck.druckeBewertung());
				}
			}
			// Six pieces at EK_PREIS 40.0 give 6 × 40.0 = 240.0, the value asserted here and
			// printed as "240.00".
			AI_InvBewertung.ArtikelBewertung a = Assert.Single(werte);
			Assert.Equal("000101", a.m_strIArtNr);
			Assert.Equal(6, a.m_iMenge);
			Assert.Equal(240.0, a.m_dEKB, 2);
			// The print lands as InventurBewertung.pdf in the temporary print folder; its text
			// must carry the valuation name, both article numbers and the value.
			string strText = AI_PDF.getText(AI_DruckBasis.getTmpDir() + "InventurBewertung.pdf");
			foreach (string s in new[] { "Bewertung 2024", "000101", "12345678901", "240.00" })
				Assert.Contains(s, strText);
		}

		/// <summary>
		/// Reads the four BGR fields of article 000101 in branch 001 straight from ARTDAT. The seek
		/// string is IARTNR followed by FILIALE, matching the ARTDAT tag, and a result of 0 means
		/// the record was found.
		/// </summary>
		private int[] Bestand()
		{
			using (DBDatei d = new DBDatei("ARTDAT"))
			{
				d.select("ARTDAT");
				Assert.Equal(0, d.HISSeek("000101001"));
				return new[] { d.GetInt("BGR1"), d.GetInt("BGR2"), d.GetInt("BGR3"), d.GetInt("BGR4") };
			}
		}

		[Fact]
		public void BestandZweierFilialenWirdOhneAuswahlmengeGesichert()
		{
			// A second branch 002 under company 01, holding four pieces only in BGR3, so
			// getOffeneFilialen lists both branches.
			using (DBDatei d = new DBDatei("FILIALEN"))
			{
				d.appendBlank();
				d.Put("NUMMER", "002");
				d.Put("FIRMA", "01");
			}
			using (DBDatei d = new DBDatei("ARTDAT"))
			{
				d.appendBlank();
				d.Put("IARTNR", "000101");
				d.Put("FILIALE", "002");
				d.Put("BGR3", 4);
			}
			// A LAUFDET entry for branch 001, size 2, quantity 1, with no ERL_DATUM; the snapshot
			// below expects 2 for size 2 instead of the 3 in ARTDAT.
			using (DBDatei d = new DBDatei("LAUFDET"))
			{
				d.appendBlank();
				d.Put("IARTNR", "000101");
				d.Put("FILIALE", "001");
				d.Put("GROESSE", 2);
				d.Put("MENGE", 1);
			}
			using (AI_Inventur inv = new AI_Inventur())
			{
				inv.setName("Zwei Filialen", false);
				inv.setStichtag(new DateTime(2024, 12, 31), false);
				inv.setFilterId(1, false);
				Assert.Equal(1, inv.insert());
				Assert.Equal(new[] { "001", "002" }, inv.getOffeneFilialen());

				AI_Filter.FILTER artikel = new AI_Filter.FILTER { m_rfStrIArtNr = "000101", m_rfStrArtikNr = "12345678901" };
				Assert.True(inv.sichereBestand(new[] { "001", "002" }, new[] { artikel }, new DateTime(2024, 12, 31), null));
				SortedList bestand = inv.getBestand("000101");
				// Branch 001 shows 2, 2, 0, 1: ARTDAT's 3 in size 2 less the LAUFDET quantity 1.
				// Branch 002 takes its 4 pieces in size 3 unchanged.
				Assert.Equal(new[] { 2, 2, 0, 1 }, (int[])bestand["001"]);
				Assert.Equal(new[] { 0, 0, 4, 0 }, (int[])bestand["002"]);
			}
		}

		[Fact]
		public void DifferenzlisteAbgleichvorschauUndProtokollWerdenGedruckt()
		{
			BewertungsTabellen();
			int iId;
			using (AI_Inventur inv = new AI_Inventur())
			{
				inv.setName("Jahresinventur", false);
				inv.setStichtag(new DateTime(2024, 12, 31), false);
				inv.setFilterId(1, false);
				iId = inv.insert();
				AI_Filter.FILTER artikel = new AI_Filter.FILTER { m_rfStrIArtNr = "000101", m_rfStrArtikNr = "12345678901" };
				Assert.True(inv.sichereBestand(new[] { "001" }, new[] { artikel }, new DateTime(2024, 12, 31), null));
				// The counts differ from the snapshot 2, 3, 0, 1 in sizes 2 and 4, which gives the
				// difference list something to show.
				Assert.True(inv.setAufnahmen("000101", new SortedList { { "001", new[] { 2, 1, 0, 2 } } }, true));
			}
			using (AI_Inventur inv = new AI_Inventur(iId))
			using (AI_DruckInventur druck = new AI_DruckInventur())
			{
				druck.Inventur = inv;
				// The difference list and the preview run before the adjustment; the protocol is
				// printed after macheSollIstAbgleich has processed branch 001.
				Assert.True(druck.druckeDifferenzliste(new[] { "001" }, null));
				Assert.True(druck.druckeAbgleichVorschau(new[] { "001" }, null));
				Assert.Equal(1, inv.macheSollIstAbgleich(new[] { "001" }, null));
				Assert.True(druck.druckeAbgleichProtokoll(new[] { "001" }, null));
			}
			// The protocol PDF must name the article by both its internal number and its article
			// number.
			string strText = AI_PDF.getText(AI_DruckBasis.getTmpDir() + "InventurAbglProtokoll.pdf");
			foreach (string s in new[] { "000101", "12345678901" })
				Assert.Contains(s, strText);
		}

		[Fact]
		public void InventurWirdAngelegtGezaehltUndAbgeglichen()
		{
			int iId;
			using (AI_Inventur inv = new AI_Inventur())
			{
				inv.setName("Jahresinventur", false);
				inv.setStichtag(new DateTime(2024, 12, 31), false);
				inv.setFilterId(1, false);
				iId = inv.insert();
				Assert.Equal(1, iId);
				Assert.Equal(new[] { "001" }, inv.getOffeneFilialen());

				AI_Filter.FILTER artikel = new AI_Filter.FILTER { m_rfStrIArtNr = "000101", m_rfStrArtikNr = "12345678901" };
				Assert.True(inv.sichereBestand(new[] { "001" }, new[] { artikel }, new DateTime(2024, 12, 31), null));
				Assert.Equal(new[] { "001" }, inv.getSichFilialen());
				Assert.Equal(new[] { 2, 3, 0, 1 }, (int[])inv.getBestand("000101")["001"]);

				// Counted quantities are keyed by branch with one int per size, and getAufnahmen
				// reads them back unchanged.
				SortedList gezaehlt = new SortedList { { "001", new[] { 2, 1, 0, 2 } } };
				Assert.True(inv.setAufnahmen("000101", gezaehlt, true));
				Assert.Equal(new[] { 2, 1, 0, 2 }, (int[])inv.getAufnahmen("000101")["001"]);
			}

			using (AI_Inventur inv = new AI_Inventur(iId))
			{
				Assert.Equal("Jahresinventur", inv.getName().Trim());
				// The adjustment processes one branch, writes the counts 2, 1, 0, 2 into ARTDAT in
				// place of 2, 3, 0, 1, and stamps today as the branch's adjustment date.
				Assert.Equal(1, inv.macheSollIstAbgleich(new[] { "001" }, null));
				Assert.Equal(new[] { 2, 1, 0, 2 }, Bestand());
				Assert.Equal(DateTime.Today, inv.getAbgleichDatum("001", true));
				// A second run on the already adjusted branch processes none and returns 0.
				Assert.Equal(0, inv.macheSollIstAbgleich(new[] { "001" }, null));

				// Rolling back restores the snapshot values in ARTDAT and resets the adjustment
				// date to DateTime.MinValue.
				Assert.True(inv.rollbackSollIstAbgleich(new[] { "001" }));
				Assert.Equal(new[] { 2, 3, 0, 1 }, Bestand());
				Assert.Equal(DateTime.MinValue, inv.getAbgleichDatum("001", true));
			}
		}
		/// <summary>
		/// The snapshot is 2, 3, 0, 1 and the counts are 2, 1, 0, 1, then ARTDAT's size 2 drops
		/// from 3 to 1 before the adjustment. Size 2 moves by count minus snapshot, 1 - 3 = -2, so
		/// 1 - 2 = -1, which is stored as 0. Rollback must give back the 1 that was in ARTDAT, not
		/// 0 + 2.
		/// </summary>
		[Fact]
		public void RuecknahmeStelltEinenAufNullGekapptenBestandWiederHer()
		{
			using (AI_Inventur inv = new AI_Inventur())
			{
				inv.setName("Jahresinventur", false);
				inv.setStichtag(new DateTime(2024, 12, 31), false);
				inv.setFilterId(1, false);
				inv.insert();
				AI_Filter.FILTER artikel = new AI_Filter.FILTER { m_rfStrIArtNr = "000101", m_rfStrArtikNr = "12345678901" };
				Assert.True(inv.sichereBestand(new[] { "001" }, new[] { artikel }, new DateTime(2024, 12, 31), null));
				Assert.True(inv.setAufnahmen("000101", new SortedList { { "001", new[] { 2, 1, 0, 1 } } }, true));
				// Two of the three pieces of size 2 were sold after the snapshot.
				using (DBDatei d = new DBDatei("ARTDAT"))
				{
					d.select("ARTDAT");
					Assert.Equal(0, d.HISSeek("000101001"));
					// Sets the current stock of size 2 to 1 while the snapshot keeps 3.
					d.Put("BGR2", 1);
				}
				Assert.Equal(1, inv.macheSollIstAbgleich(new[] { "001" }, null));
				Assert.Equal(new[] { 2, 0, 0, 1 }, Bestand());
				Assert.True(inv.rollbackSollIstAbgleich(new[] { "001" }));
				Assert.Equal(new[] { 2, 1, 0, 1 }, Bestand());
			}
		}

		[Fact]
		public void SperreHaeltWennEineWeitereInventurAngelegtWird()
		{
			using (AI_Inventur inv = new AI_Inventur())
			{
				inv.setName("Jahresinventur", false);
				inv.setStichtag(new DateTime(2024, 12, 31), false);
				inv.setFilterId(1, false);
				inv.insert();
				Assert.True(inv.sperre());
				// sperre leaves exactly one INV*.LOCK file in the folder returned by
				// DBCode.GetUSER().
				string strSperre = Assert.Single(Directory.GetFiles(DBCode.GetUSER(), "INV*.LOCK"));
				// Creating and disposing a second inventory object in between must not release the
				// first one's lock.
				using (new AI_Inventur())
				{
				}
				// The lock file is still held open, so no one else can open it for writing.
				Assert.Throws<IOException>(() => new FileStream(strSperre, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite).Dispose());
				// Releases the lock before the inventory object is disposed.
				inv.entsperre();
			}
		}
	}
}
