/*
 * Tests how AI_OrderSheetImport turns a text order sheet into an article and its client price
 * groups. The sheet has key=value header lines and a block between Preisgruppen markers, with one
 * tab-separated entry per group. The constructor registers index tags and creates the tables the
 * import reads and writes: one existing article, a four-size grid 7 and main client 01. The test
 * imports one sheet that creates an article, then a missing file, both recorded in the same status
 * list. It then imports a second sheet without size bounds that updates the existing group.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using HISForm.Tools;
using MiroRo.OrderSheet;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// An order sheet (key/value lines, blocks of tab-separated entries) becomes an article
	/// with its client's price group.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class OrderSheetTests : JobDaten
	{
		/// <summary>
		/// Articles are indexed by IARTNR and ARTIKEL_NR, price groups by IARTNR+GRUPPE, client
		/// price groups by MANDANT+IARTNR+GRUPPE, and article texts by IARTNR.
		/// </summary>
		public OrderSheetTests() : base(Tag("ARTIKEL", "IARTNR", "IARTNR"), Tag("ARTIKEL", "ARTNR", "ARTIKEL_NR"), Tag("PREISGRP", "PREISGRP", "IARTNR+GRUPPE"),
			Tag("MANPRGR", "MANPRGR", "MANDANT+IARTNR+GRUPPE"), Tag("ART_TXT2", "ART_TXT2", "IARTNR"))
		{
			// Article 000101 already exists, so the imported article must get another internal
			// number, as asserted later.
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("WARGRP", 'C', 4), F("GROESS", 'N', 3), F("LIEF_NR", 'C', 20), F("LIEFERANT", 'C', 5),
				F("ART", 'N', 2), F("FORM", 'N', 3), F("SAISON", 'N', 3), F("ZUS_TEXT", 'C', 30), F("ERF_DATUM", 'D', 8) },
				t => { t.Put("IARTNR", "000101"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); });
			Tab("EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) });
			Tab("ART_TXT2", new[] { F("IARTNR", 'C', 6), F("ART", 'N', 2), F("POS", 'N', 2), F("TEXT", 'C', 60) });
			// Grid 7 lists sizes 36 to 39 at positions 1 to 4, so a size named on the sheet maps
			// to its position: 37 is position 2.
			Tab("GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4) },
				t => { t.Put("GG", 7); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			// the fields of a price group as data/make_data.py lays them out
			FIELD4INFONet[] preis = new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2),
				F("EK_PREIS", 'N', 10, 2), F("RED_SKONTO", 'N', 10, 2), F("RABATT", 'N', 6, 2) }
				.Concat(Enumerable.Range(1, 10).SelectMany(i => new[] { F("RABTXT" + i, 'C', 10), F("RABVON" + i, 'C', 1), F("RABPROZ" + i, 'N', 6, 2) }))
				.Concat(new[] { F("SKONTO", 'N', 6, 2), F("SKONTOTAGE", 'N', 3), F("REKLA_RAB", 'N', 6, 2), F("REKLRABVON", 'C', 1), F("TRANS_KOST", 'N', 10, 2),
					F("ZOLL", 'N', 10, 2), F("ZINS", 'N', 6, 2), F("VALUTA", 'N', 3), F("VK1", 'N', 10, 2), F("VK2", 'N', 10, 2), F("VK3", 'N', 10, 2),
					F("PRAEMIE", 'N', 10, 2), F("MISCHEKB", 'N', 10, 2), F("MISCHEKN", 'N', 10, 2), F("KAT_NR", 'C', 20), F("PR_AKTIV", 'C', 3), F("WAEHRUNG", 'C', 3),
					F("WAEHRKURS", 'N', 12, 6), F("WAEHRBET", 'N', 10, 2), F("WAEHRDAT", 'D', 8), F("MWST", 'N', 1), F("IST_EURO", 'C', 1) }).ToArray();
			Tab("PREISGRP", preis);
			// A client price group is the client and currency prefix, every PREISGRP field, then
			// seven M-prefixed amounts in the client's currency.
			Tab("MANPRGR", new[] { F("MANDANT", 'C', 2), F("MWAEHRUNG", 'C', 3) }.Concat(preis)
				.Concat(new[] { "MVK1", "MVK2", "MVK3", "MEK_PREIS", "MRED_SKONT", "MMISCHEKB", "MMISCHEKN" }.Select(f => F(f, 'N', 10, 2))).ToArray());
			Tab("WAEHRUNG", new[] { F("KURZ", 'C', 3), F("BEZEICH", 'C', 30), F("FAKTOR", 'N', 12, 6), F("DATUM", 'D', 8) });
			// Client 01 is the main client and keeps its prices in EUR.
			Tab("MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30), F("WAEHRUNG", 'C', 3), F("HAUPTMANDA", 'C', 1) },
				t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); t.Put("HAUPTMANDA", "J"); });
		}

		[Fact]
		public void BestellvorlageLegtArtikelMitPreisgruppeAn()
		{
			string strDatei = Path.Combine(Ordner, "os1.txt");
			// Written in code page 1252 with CRLF line ends and decimal commas (45,00), as the
			// import expects to read it.
			File.WriteAllText(strDatei, "ArtikelNr=12345678909\r\nHisID_Warengruppe=1210\r\nHisID_GG=7\r\nFabrikArtikelNr=F-77\r\nGroesseVon=1\r\nGroesseBis=4\r\n"
				+ "<Preisgruppen Start>\r\nHisID_Mandant=01\tGroesse Bis=37\tEK_Waehrung=EUR\tEK_BetragWaehrung=45,00\tVK_MandantWaehrung=119,95\r\n"
				+ "HisID_Mandant=01\tEK_Waehrung=EUR\tEK_BetragWaehrung=48,00\tVK_MandantWaehrung=129,95\r\n<Preisgruppen Ende>\r\n", Encoding.GetEncoding(1252));
			// Both start as null and are passed by ref. The import creates the status list and
			// appends one entry per call.
			List<AI_OrderSheetImportStatus> status = null;
			AI_WaitForm wait = null;

			AI_OrderSheetImport.importOrderSheet(strDatei, ref status, ref wait);
			// A missing file does not throw; it adds a status entry with an error text.
			AI_OrderSheetImport.importOrderSheet(Path.Combine(Ordner, "fehlt.txt"), ref status, ref wait);

			Assert.Equal(2, status.Count);
			// A null or empty Fehler both mean the sheet was imported.
			Assert.Equal("", status[0].Fehler ?? "");
			string strIArtNr = Assert.Single(status[0].IArtNr);
			Assert.NotEqual("000101", strIArtNr);
			// ArtikelNr goes to ARTIKEL_NR, FabrikArtikelNr to LIEF_NR and HisID_Warengruppe to
			// WARGRP.
			Assert.Equal(1, Zaehle("ARTIKEL", d => d.GetTrim("IARTNR") == strIArtNr && d.GetTrim("ARTIKEL_NR") == "12345678909" && d.GetTrim("LIEF_NR") == "F-77"
				&& d.GetTrim("WARGRP") == "1210"));
			// The first entry stops at size 37, position 2 in grid 7, so it covers positions 1 to
			// 2. Its VK_MandantWaehrung goes to VK1.
			Assert.Equal(1, Zaehle("MANPRGR", d => d.GetTrim("IARTNR") == strIArtNr && d.GetInt("GRVON") == 1 && d.GetInt("GRBIS") == 2 && d.GetDouble("VK1") == 119.95));
			// The second entry names no upper size and takes the rest of the range, positions 3 to
			// 4. With both the purchase and the client currency in EUR, 48,00 lands in EK_PREIS
			// and MEK_PREIS alike.
			Assert.Equal(1, Zaehle("MANPRGR", d => d.GetTrim("IARTNR") == strIArtNr && d.GetInt("GRVON") == 3 && d.GetInt("GRBIS") == 4 && d.GetDouble("EK_PREIS") == 48.0
				&& d.GetDouble("MEK_PREIS") == 48.0 && d.GetDouble("MVK1") == 129.95));
			Assert.NotEqual("", status[1].Fehler);

			// a sheet without GroesseVon/GroesseBis updates the article's first group within its size range
			File.WriteAllText(strDatei, "ArtikelNr=12345678909\r\n<Preisgruppen Start>\r\nHisID_Mandant=01\tGroesse Bis=37\tEK_Waehrung=EUR\tEK_BetragWaehrung=46,00\tVK_MandantWaehrung=119,95\r\n"
				+ "<Preisgruppen Ende>\r\n", Encoding.GetEncoding(1252));
			// Same file path, new content. The status list keeps growing, so this result is the
			// third entry.
			AI_OrderSheetImport.importOrderSheet(strDatei, ref status, ref wait);
			Assert.Equal("", status[2].Fehler ?? "");
			// GRANF 1 and GREND 4 are the range stored from the first sheet's
			// GroesseVon/GroesseBis. Only the group at positions 1 to 2 takes the new price 46,00.
			Assert.Equal(1, Zaehle("MANPRGR", d => d.GetTrim("IARTNR") == strIArtNr && d.GetInt("GRANF") == 1 && d.GetInt("GREND") == 4 && d.GetInt("GRVON") == 1
				&& d.GetInt("GRBIS") == 2 && d.GetDouble("MEK_PREIS") == 46.0));
		}
	}
}
