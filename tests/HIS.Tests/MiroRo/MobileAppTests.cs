/*
 * Exercises the mobile-app requests of user App-001 against tables and INI files written into the
 * DBF folder. Covered are the service list and a photo upload, the monthly revenue list, and an
 * article lookup by EAN followed by a stock transfer between two branches. Each request returns
 * its answer through an out parameter, and the tests check both that answer and what was written
 * to files and tables.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using HisCloudLib.MobileApp;
using MiroRo.MobileApp;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The mobile-app backend for one app user, configured in HISPellenoRetailMobile.ini: its
	/// services, a photo taken by the app stored as the article's picture, the picture query
	/// (the thumbnail comes from mkstamp.exe, a Windows program outside the repository), the QR
	/// setup code; an article query by EAN and a transfer booked through the back office's till
	/// transfers.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class MobileAppTests : JobOrdner
	{
		[Fact]
		public void AppSiehtIhreDiensteUndLaedtEinArtikelbildHoch()
		{
			// The pool folder receives the upload whose number matches no article.
			string strBildpool = Path.Combine(m_strOrdner, "bildpool");
			Directory.CreateDirectory(strBildpool);
			// The Notiz of section _1 comes back as the displayname for App-001.
			File.WriteAllText(m_strDbf + "HISPellenoRetailMobile.ini", "[MobileApp_Einstellungen]\r\nArtikelFilialanzeige=0\r\nUmsatzFilialanzeige=1\r\nUmsatzFilialgruppe=Nord\r\n"
				+ "[MobileApp_Einstellungen_1]\r\nNotiz=Verkauf Linz\r\n[MobileApp_Bilderupload]\r\nBildpool=" + strBildpool + "\r\nModus=0\r\n");
			Dictio("ARTIKEL", "ARTIKEL", "IARTNR");
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10) }, t => t.Put("NUMMER", "001"), t => t.Put("NUMMER", "003"));
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("BILD", 'L', 1) }, t => { t.Put("IARTNR", "123456"); t.Put("BILD", false); });

			Antwort_Anfrage_APPSTATUS status;
			Assert.True(AI_MobileApp.holeServices("App-001", new Anfrage_APPSTATUS { language = "en" }, out status));
			Assert.Equal("Verkauf Linz", status.displayname);
			// ARTIKEL and BILDERUPLOAD succeed, while UMSATZ and WALKTALK do not; the UMSATZ entry
			// carries an "Access denied" message.
			Assert.Equal(new[] { "ARTIKEL:True", "UMSATZ:False", "BILDERUPLOAD:True", "WALKTALK:False" }, status.services.Select(s => s.service + ":" + s.success));
			Assert.StartsWith("Access denied", status.services[1].message);

			string strFoto = Convert.ToBase64String(new byte[] { 0xFF, 0xD8, 0xFF, 0xE0, 1, 2, 3 });
			Antwort_Anfrage_BILDERUPLOAD upload;
			// Two photos with the same bytes: 123456 exists in ARTIKEL, 654321 does not.
			AI_MobileApp.Bilderupload("App-001", new Anfrage_BILDERUPLOAD { bilder = new List<Anfrage_BILDERUPLOAD_Bild> {
				new Anfrage_BILDERUPLOAD_Bild { nrmodus = "internartnr", nr = "123456", dateiname = "IMG_1.jpg", image = strFoto },
				new Anfrage_BILDERUPLOAD_Bild { nrmodus = "internartnr", nr = "654321", dateiname = "IMG_2.jpg", image = strFoto } } }, out upload);
			Assert.Equal(new[] { true, false }, upload.bilder.Select(b => b.success));
			Assert.Equal("Nr unbekannt", upload.bilder[1].message);
			// The known article's photo is stored byte for byte as 123/123456.JPG under DBF, and
			// its BILD flag is set, as checked below.
			Assert.Equal(Convert.FromBase64String(strFoto), File.ReadAllBytes(Path.Combine(m_strDbf, "123", "123456.JPG")));
			// The unknown number's photo is kept in the pool under its original file name.
			Assert.True(File.Exists(Path.Combine(strBildpool, "IMG_2.jpg")));
			using (DBDatei artikel = new DBDatei("ARTIKEL"))
			{
				artikel.go(1);
				Assert.True(artikel.GetBool("BILD"));
			}

			// the picture query has mkstamp.exe make the thumbnail from a list file; without the
			// program no thumbnail comes back and the list stays
			Antwort_Anfrage_BILDER bild;
			AI_MobileApp.holeArtikelbild("App-001", new Anfrage_BILDER { bildnr = "123456" }, out bild);
			Assert.Equal("", bild.image);
			Assert.Equal("@LISTE\n123456\n", File.ReadAllText(Path.Combine(m_strDbf, "mkstamp_123456.txt")).Replace("\r\n", "\n"));

			// the setup code the app scans: a QR image named after the user and the note
			string strQR = new AI_MobileApp_AppSettings(1).createQRCode("YOUR_SYS_ID", "YOUR_SYS_KEY", m_strOrdner);
			Assert.Equal(Path.Combine(m_strOrdner, "App-001_Verkauf Linz.jpg"), strQR);
			using (System.Drawing.Image qr = System.Drawing.Image.FromFile(strQR))
				Assert.True(qr.Width > 100 && qr.Width == qr.Height);
		}

		[Fact]
		public void MonatsumsatzEinesVorjahresmonatsListetDessenTage()
		{
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("WAEHRUNG", 'C', 3) }, t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); });
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10) }, t => t.Put("NUMMER", "001"));
			// The first day of the same month one year back. A month of 30 days must yield 30
			// entries, the first ending with the 30th in dd.MM.yyyy form.
			DateTime dtVon = new DateTime(DateTime.Today.Year - 1, DateTime.Today.Month, 1);

			Antwort_Anfrage_UMSATZ_MONAT monat;
			// The date is sent in dd.MM.yyyy form, the same form the entries end with.
			AI_MobileApp.holeUmsatz("App-001", new Anfrage_UMSATZ { datum = dtVon.ToString("dd.MM.yyyy") }, out monat);

			// the days of that month, the last first
			Assert.Equal(DateTime.DaysInMonth(dtVon.Year, dtVon.Month), monat.Monatsumsatz.Count);
			Assert.EndsWith(dtVon.AddMonths(1).AddDays(-1).ToString("dd.MM.yyyy"), monat.Monatsumsatz[0].Datum);
		}

		/// <summary>
		/// Returns BGR2 and BGR3 of the first ARTDAT row of the branch, walking from the top until
		/// a move fails or the end is reached; it returns null if the branch has no row.
		/// </summary>
		private int[] Bestand(string strFiliale)
		{
			using (DBDatei db = new DBDatei("ARTDAT"))
				for (int rc = db.HISTop(); rc == 0 && !db.eof(); rc = db.HISSkip(1, true))
					if (db.GetTrim("FILIALE") == strFiliale)
						return new[] { db.GetInt("BGR2"), db.GetInt("BGR3") };
			return null;
		}

		[Fact]
		public void AppFragtEinenArtikelAbUndBuchtEineWarenverschiebung()
		{
			File.WriteAllText(m_strDbf + "HISPellenoRetailMobile.ini", "[MobileApp_Einstellungen_1]\r\nStationsNr=5\r\n");
			File.WriteAllText(m_strDbf + "global.ini", "[Einstellungen]\r\nKassUml=1\r\n");
			// Each triple is table, tag and key expression; WVIMPKAS gets five tags over the same
			// table.
			Dictio("FIL_PREI", "FIL_PREI", "IARTNR+FILIALE+GRUPPE", "WV_KOPF", "WV_KOPF", "IARTNR+VERSCHI_NR", "WV_POS", "WV_POS", "IARTNR+VERSCHI_NR+GROESSE",
				"WVIMPKAS", "WVIMPKID", "ID", "WVIMPKAS", "WVIMPKKN", "ART+IARTNR+KASSE+NUMMER", "WVIMPKAS", "WVIMPKVN", "ART+KASSE+IARTNR+VERSCHI_NR",
				"WVIMPKAS", "WVIMPKDZ", "KASSE+DATUM+ZEIT+ART", "WVIMPKAS", "WVIMPKAS", "FILIALE+NUMMER");
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("WAEHRUNG", 'C', 3) }, t => { t.Put("NUMMER", "01"); t.Put("WAEHRUNG", "EUR"); });
			Tabelle(m_strDbf + "FIRMEN", new[] { F("NUMMER", 'C', 3), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "001"); t.Put("MANDANT", "01"); });
			// Linz and Wels both belong to firm 001 under MANDANT 01 with EUR.
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10), F("FIRMA", 'C', 3) },
				t => { t.Put("NUMMER", "001"); t.Put("KURZ", "Linz"); t.Put("FIRMA", "001"); }, t => { t.Put("NUMMER", "002"); t.Put("KURZ", "Wels"); t.Put("FIRMA", "001"); });
			// Three empty catalog tables sharing one field layout.
			foreach (string strKatalog in new[] { "LIEFERER", "SAISONS", "FARBEN" })
				Tabelle(m_strDbf + strKatalog, new[] { F("NUMMER", 'N', 5), F("NAME1", 'C', 30), F("TEXT", 'C', 30) });
			Tabelle(m_strDbf + "FILSTAT", new[] { F("KASSE", 'C', 3), F("ALT_FIL1", 'C', 3), F("ALT_FIL2", 'C', 3) });
			Tabelle(m_strDbf + "ART_TXT2", new[] { F("IARTNR", 'C', 6), F("ART", 'N', 2), F("POS", 'N', 2), F("TEXT", 'C', 60) });
			Tabelle(m_strDbf + "GROESSEN", new[] { F("GG", 'N', 4), F("GR1", 'C', 5), F("GR2", 'C', 5), F("GR3", 'C', 5), F("GR4", 'C', 5) },
				t => { t.Put("GG", 1); t.Put("GR1", "36"); t.Put("GR2", "37"); t.Put("GR3", "38"); t.Put("GR4", "39"); });
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("BEZEICH", 'C', 30) },
				t => { t.Put("IARTNR", "000100"); t.Put("ARTIKEL_NR", "47110100001"); t.Put("GROESS", 1); t.Put("BEZEICH", "Pumps"); });
			// One price group covers all four sizes at VK1 59.95; MANPRGR and FIL_PREI stay empty.
			Tabelle(m_strDbf + "PREISGRP", new[] { F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2), F("GRANF", 'N', 2), F("GREND", 'N', 2), F("GRVON", 'N', 2), F("GRBIS", 'N', 2), F("VK1", 'N', 10, 2) },
				t => { t.Put("IARTNR", "000100"); t.Put("GRUPPE", "01"); t.Put("GRANF", 1); t.Put("GREND", 4); t.Put("GRVON", 1); t.Put("GRBIS", 4); t.Put("VK1", 59.95); });
			Tabelle(m_strDbf + "MANPRGR", new[] { F("MANDANT", 'C', 2), F("IARTNR", 'C', 6), F("GRUPPE", 'C', 2) });
			Tabelle(m_strDbf + "FIL_PREI", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("GRUPPE", 'C', 2), F("VK1", 'N', 10, 2) });
			// The two EANs map article 000100 to size positions 02 and 03, which are 37 and 38 in
			// size group 1.
			Tabelle(m_strDbf + "EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) },
				t => { t.Put("IARTNR", "000100"); t.Put("GROESSE", "02"); t.Put("CODE", "4001234567892"); }, t => { t.Put("IARTNR", "000100"); t.Put("GROESSE", "03"); t.Put("CODE", "4001234567908"); });
			// Only branch 001 has stock, 5 in BGR2 and 4 in BGR3, nine pieces in all; branch 002
			// has no ARTDAT row yet.
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 4), F("BGR2", 'N', 4), F("BGR3", 'N', 4), F("BGR4", 'N', 4) },
				t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("BGR2", 5); t.Put("BGR3", 4); });
			Tabelle(m_strDbf + "WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("ART", 'C', 2), F("STATUS", 'C', 2), F("VONFIL", 'C', 3), F("ANFIL", 'C', 3),
				F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4), F("LIEF_DRUCK", 'L', 1), F("BEMERKUNG", 'M', 10) });
			Tabelle(m_strDbf + "WV_POS", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE_SOLL", 'N', 5), F("MENGE_IST", 'N', 5),
				F("ERLEDIGT", 'D', 8), F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4) });
			Tabelle(m_strDbf + "WVIMPKAS", new[] { F("ID", 'C', 8), F("KASSE", 'C', 3), F("VERSCHI_NR", 'C', 12), F("VERSNR_ORG", 'C', 12), F("NUMMER", 'C', 10), F("LAUFNR", 'C', 3),
				F("IARTNR", 'C', 6), F("ARTIKELNR", 'C', 20), F("FILIALE", 'C', 3), F("VONFILIALE", 'C', 3), F("ANFILIALE", 'C', 3), F("GROESSE", 'C', 2), F("GROESSETXT", 'C', 5),
				F("MENGE", 'N', 5), F("MENGE_ORG", 'N', 5), F("MENGE_SOLL", 'N', 5), F("MESOLL_ORG", 'N', 5), F("MENGE_GEBU", 'N', 5), F("DATUM", 'C', 8), F("ZEIT", 'C', 6),
				F("ART", 'C', 2), F("TRANS_ID", 'C', 20), F("PERSNR", 'C', 4), F("ALT_FIL1", 'C', 3), F("AF1_MENGE", 'N', 5), F("AF1_VERSNR", 'C', 12), F("ALT_FIL2", 'C', 3),
				F("AF2_MENGE", 'N', 5), F("AF2_VERSNR", 'C', 12), F("ANZ_BUCH", 'N', 3), F("FEHLER", 'N', 3), F("GEBUCHT", 'L', 1),
				F("BUCHDAT", 'C', 8), F("BUCHZEIT", 'C', 6) });

			// the app scans an EAN: the article with its sizes and the stock of the branches that have some
			Antwort_Anfrage_ARTIKEL artikel;
			// The EAN alone resolves to article 000100, whose internal number comes back as
			// BildNr.
			Assert.True(AI_MobileApp.holeArtikel("App-001", new Anfrage_ARTIKEL { artnr = "4001234567892" }, out artikel));
			Assert.Equal("000100", artikel.BildNr);
			Assert.Equal(new[] { "36", "37", "38", "39" }, artikel.Groessen);
			// The total is 5 + 4 = 9, and only Linz is listed, with 5 pieces of size 37 and 4 of
			// size 38.
			Assert.Equal(9, artikel.Bestand);
			Antwort_Anfrage_ARTIKEL_Filialbestand linz = Assert.Single(artikel.FilialenBestaende);
			Assert.Equal("Linz", linz.FilName);
			Assert.Equal(new[] { "37:5", "38:4" }, linz.FilialBestandTyp[0].GroessenBestaende.Select(g => g.Groesse + ":" + g.Bestand));

			// two pieces of size 37 and one of 38 sent from Linz to Wels: a till transfer, booked at once
			Antwort_Anfrage_WARENVERSCHIEBUNGEN wv;
			AI_MobileApp.bucheWarenverschiebung("App-001", new Anfrage_WARENVERSCHIEBUNGEN { vonfil = "001", anfil = "002", warenverschiebungen = new List<Anfrage_WARENVERSCHIEBUNG> {
				new Anfrage_WARENVERSCHIEBUNG { barcode = "4001234567892", anzahl = 2 }, new Anfrage_WARENVERSCHIEBUNG { barcode = "4001234567908", anzahl = 1 } } }, out wv);
			Assert.True(wv.success);
			// Linz drops from 5 and 4 to 3 and 3. Wels had no ARTDAT row before and now has one
			// with 2 and 1, so the booking created it.
			Assert.Equal(new[] { 3, 3 }, Bestand("001"));
			Assert.Equal(new[] { 2, 1 }, Bestand("002"));
			using (DBDatei kopf = new DBDatei("WV_KOPF"))
			{
				// The booking leaves one header record in WV_KOPF, with ART "KU" and STATUS "ER".
				Assert.Equal(1, kopf.recCount());
				kopf.go(1);
				Assert.Equal("KU/ER", kopf.GetTrim("ART") + "/" + kopf.GetTrim("STATUS"));
			}
		}
	}
}
