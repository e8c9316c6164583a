/*
 * Writes small dBase tables per test: two branches, two articles and stock of 5 pieces of 000100
 * in size 2 of branch 001. Each test then calls one MiroRo movement (ordering, goods receipt,
 * requests between branches, sale, cancellation, exchange, labels, list printing) and reads the
 * tables back. Bestand and Saetze scan tables record by record, so the checks do not depend on any
 * index. Felder turns a compact field spec into dBase field definitions for every table the tests
 * create.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.BrisaTia;
using MiroRo.Disposition;
using MiroRo.Drucken;
using MiroRo.Umlagern;
using MiroRo.Umtausch;
using MiroRo.Verkauf;
using MiroRo.Wareneingang;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// The movements of MiroRo on data the test writes: branches 001 and 002, articles 000100 and
	/// 000200, 5 pieces of 000100 size 2 in branch 001 (ARTDAT).
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class BewegungenTests : JobOrdner
	{
		/// <summary>
		/// Each space-separated entry is NAME:TypeLength[.Decimals]; for example "PREIS:N10.2"
		/// becomes F("PREIS", 'N', 10, 2) and "IARTNR:C6" becomes F("IARTNR", 'C', 6, 0). It then
		/// adds iGroessen numeric fields of width 5, named prefix + 1..n (BGR1.., or BEGR1.. for
		/// orders).
		/// </summary>
		private static FIELD4INFONet[] Felder(string strFelder, int iGroessen = 0, string strGroesse = "BGR")
		{
			List<FIELD4INFONet> l = new List<FIELD4INFONet>();
			foreach (string f in strFelder.Split(' '))
			{
				string[] t = f.Split(':');
				l.Add(F(t[0], t[1][0], int.Parse(t[1].Substring(1).Split('.')[0]), t[1].Contains(".") ? int.Parse(t[1].Split('.')[1]) : 0));
			}
			for (int i = 1; i <= iGroessen; i++)
				l.Add(F(strGroesse + i, 'N', 5));
			return l.ToArray();
		}

		/// <summary>
		/// The sales receipt layout is shared by VERKAUF and RCKNAHME, and each adds its own
		/// trailing fields.
		/// </summary>
		private const string Beleg = "ID:C10 IARTNR:C6 GROESSE:C2 JAHR:C4 MONAT:C2 TAG:C2 ZEIT:C5 FILIALE:C3 KASSE:C3 BELEGNR:N6 POS:N3 VERKAUFER:C6 KUND_NR:C10 PREIS:N10.2 MPREIS:N10.2 ORG_PREIS:N10.2 VKAKTIV:N10.2 RABATT:N10.2 EKB:N10.2 EKN:N10.2 PRAEMIE:N8.2 MPRAEMIE:N8.2 PRAEM_KAS:N8.2 KRED_KARTE:N2 REDGPOS:C6 REDGVORG:C6 ALT_FIL1:C3 GEBUCHT:L1";

		public BewegungenTests()
		{
			Tabelle(m_strDbf + "FILIALEN", Felder("NUMMER:C3 NAME1:C30 TYP:N1"), t => t.Put("NUMMER", "001"), t => t.Put("NUMMER", "002"));
			Tabelle(m_strDbf + "ARTIKEL", Felder("IARTNR:C6 ARTIKEL_NR:C20"), t => { t.Put("IARTNR", "000100"); t.Put("ARTIKEL_NR", "SCHUH-100"); },
				t => { t.Put("IARTNR", "000200"); t.Put("ARTIKEL_NR", "STIEFEL-200"); });
			// ARTDAT gets five size columns, and only BGR2 of 000100 in branch 001 is stocked,
			// with 5.
			Tabelle(m_strDbf + "ARTDAT", Felder("IARTNR:C6 FILIALE:C3", 5), t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("BGR2", 5); });
		}

		/// <summary>
		/// Returns the stock of article 000100 only, for the given branch and size column. It
		/// returns 0 when the branch has no ARTDAT row, as for branch 002 before any movement.
		/// </summary>
		private int Bestand(string strFiliale, int iGroesse)
		{
			using (DBDatei db = new DBDatei("ARTDAT"))
			{
				for (int rc = db.HISTop(); rc == 0 && !db.eof(); rc = db.HISSkip(1, true))
					if (db.GetTrim("IARTNR") == "000100" && db.GetTrim("FILIALE") == strFiliale)
						return db.GetInt("BGR" + iGroesse);
			}
			return 0;
		}

		/// <summary>
		/// Collects one field, trimmed, from every record in table order. An empty table gives an
		/// empty list.
		/// </summary>
		private static List<string> Saetze(string strTabelle, string strFeld)
		{
			List<string> l = new List<string>();
			using (DBDatei db = new DBDatei(strTabelle))
				for (int rc = db.HISTop(); rc == 0 && !db.eof(); rc = db.HISSkip(1, true))
					l.Add(db.GetTrim(strFeld));
			return l;
		}

		private void Verkaeufe() => Tabelle(m_strDbf + "VERKAUF", Felder(Beleg + " UMTAUSCH:L1 REKLAMIERT:L1 STORNO:L1"));

		/// <summary>
		/// Builds a sale of one piece of size 2 at the given price, with a single discount equal to
		/// the gap to 59.95. At 49.95 that discount is 10.00; at 59.95 it is 0. The branch is given
		/// as "1", while the tables store "001".
		/// </summary>
		private static AI_Verkauf.VERKAUF Verkauf(double dPreis) => new AI_Verkauf.VERKAUF
		{
			m_strIArtNr = "000100", m_iGrosseInGG = 2, m_dtDatumZeit = new DateTime(2025, 3, 10, 14, 30, 0), m_strFiliale = "1",
			m_dPreis = dPreis, m_dAktivPreis = 59.95, m_dSollPreis = 59.95, m_strPersNr = "000042", m_strKundNr = "",
			m_vRabatte = new List<AI_Verkauf.VERKAUF_RABATT> { new AI_Verkauf.VERKAUF_RABATT { m_dRabatt = 59.95 - dPreis, m_strArt = "20", m_strGrund = "01" } }
		};

		[Fact]
		public void DispositionWirdAngelegtUndLiefertErstenUndLetztenTermin()
		{
			Tabelle(m_strDbf + "ARTBEST", Felder("IARTNR:C6 FILIALE:C3 JAHR:C4 MONAT:C2 DEKADE:C1 AUF_NRINT:C8 AUF_NR:C15 AUF_DATUM:D8 ORDERTYP:C2 VORMERK:C3 DRUCKDAT:D8 ERF_DATUM:D8", 5, "BEGR"));
			using (AI_Artikel artikel = new AI_Artikel())
			{
				// Looks up the article by its short number "100"; it is found as 000100.
				Assert.True(artikel.loadWithIArtNr("100"));
				using (DIS_Disposition dispo = new DIS_Disposition(artikel))
				{
					// Returns the number of pieces ordered. 2 + 1 = 3 for decade 3, month 05 in
					// branch 001; the second call orders 1 piece for decade 12, month 03 in branch
					// 002.
					Assert.Equal(3, dispo.erzeugeDispo("001", "", "3", "05", "2025", new[] { 2, 1 }, "01", "B-77"));
					Assert.Equal(1, dispo.erzeugeDispo("002", "", "12", "03", "2025", new[] { 0, 0, 1 }));
					// The call with the extra true flag adds to the same order of branch 001.
					// Sizes become 2 and 1 + 2 = 3, and the call returns the 2 new pieces.
					Assert.Equal(2, dispo.erzeugeDispo("001", "", "3", "05", "2025", new[] { 0, 2 }, true, "01", "B-77"));

					string strFil, strDekade, strMonat, strJahr;
					// With true the earliest date is returned (month 03, branch 002); with false
					// the latest (month 05, branch 001).
					Assert.True(dispo.getFirstLastDispoTermin(out strFil, out strDekade, out strMonat, out strJahr, true));
					Assert.Equal(new[] { "002", "12", "03", "2025" }, new[] { strFil, strDekade, strMonat, strJahr });
					Assert.True(dispo.getFirstLastDispoTermin(out strFil, out strDekade, out strMonat, out strJahr, false));
					Assert.Equal(new[] { "001", "3", "05", "2025" }, new[] { strFil, strDekade, strMonat, strJahr });
					DIS_Disposition.SDIS_Disposition bestellt = Array.Find(dispo.getDispoArray(), s => s.strBestFil == "001");
					Assert.Equal(new[] { 2, 3, 0, 0, 0 }, bestellt.vBest);
					Assert.Equal("B-77", bestellt.strAuftragsnummer);
				}
			}
		}

		[Fact]
		public void WareneingangWirdAufDieDispositionGebuchtUndExportiert()
		{
			Tabelle(m_strDbf + "ARTBEST", Felder("IARTNR:C6 FILIALE:C3 JAHR:C4 MONAT:C2 DEKADE:C1 AUF_NRINT:C8 AUF_NR:C15 LIEFERANT:C5 ORDERTYP:C2 DRUCKDAT:D8 ERF_DATUM:D8", 5, "BEGR"),
				t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("JAHR", "2025"); t.Put("MONAT", "03"); t.Put("DEKADE", "1"); t.Put("AUF_NRINT", "00000007"); t.Put("AUF_NR", "B-77"); t.Put("LIEFERANT", "00123"); t.Put("BEGR2", 4); });
			Tabelle(m_strDbf + "ART_EING", Felder("REF_ID:C10 IARTNR:C6 FILIALE:C3 JAHR:C4 MONAT:C2 TAG:C2 EING_ZEIT:C4 EING_USER:C4 AUF_NR:C15 LIEF_NR:C15 LIEFERANT:C5 ORDERTYP:C2 DDEK:C1 DMONAT:C2 DJAHR:C4 STORNO:D8", 5));
			string[] strLS;
			// Books a receipt of 3 pieces of size 2 into branch "1" against order B-77 with
			// delivery note LS-9, and returns one receipt number.
			Assert.Equal(1, EIN_Wareneingang.schreibeWareneingangZentral("000100", "1", "202503121015", new[] { 0, 3, 0, 0, 0 }, out strLS, "", "", "B-77", false, false, "LS-9", "", "", "", "1", "0", "0", "0", "0", false));
			Assert.Equal(new[] { "0000000001" }, strLS);
			// Stock rises from 5 to 8, and the open order quantity BEGR2 falls from 4 to 1.
			Assert.Equal(8, Bestand("001", 2));
			Assert.Equal(new List<string> { "1" }, Saetze("ARTBEST", "BEGR2"));

			string strDatei = Path.Combine(m_strOrdner, "sapwe.csv");
			// The export writes receipts from the given day on, one line each: receipt, order,
			// delivery note, branch, article, article number, receipt day, size, quantity,
			// supplier. A start day after the receipt yields 0 lines.
			Assert.Equal(1, EIN_Wareneingang.erzeugeSAPWEDaten("20250301", strDatei));
			Assert.Equal(new[] { "0000000001;B-77;LS-9;001;000100;SCHUH-100;20250312;02;3;00123" }, File.ReadAllLines(strDatei));
			Assert.Equal(0, EIN_Wareneingang.erzeugeSAPWEDaten("20250313", strDatei));
		}

		[Fact]
		public void AnforderungWirdVersandtUndEmpfangenUndBewegtDenBestandBeiderFilialen()
		{
			Tabelle(m_strDbf + "WV_KOPF", Felder("IARTNR:C6 VERSCHI_NR:C12 ART:C2 STATUS:C2 VONFIL:C3 ANFIL:C3 ERF_DAT:D8 ERF_ZEIT:C4 ERF_USER:C4 LASTUSER:C4 LIEF_NR:C12 LIEF_DAT:D8 LIEF_DRUCK:L1 RECH_NR:C12 RECH_DAT:D8 BEMERKUNG:M10"));
			Tabelle(m_strDbf + "WV_POS", Felder("IARTNR:C6 VERSCHI_NR:C12 GROESSE:C2 MENGE_SOLL:N5 MENGE_IST:N5 ERLEDIGT:D8 ERF_DAT:D8 ERF_ZEIT:C4 ERF_USER:C4 LASTUSER:C4"));
			Tabelle(m_strDbf + "WV_ANFOR", Felder("IARTNR:C6 VERSCHI_NR:C12 GROESSE:C2 KONTROLLNR:C12 MENGE:N5 ABDATUM:D8 ABZEIT:C4 ANDATUM:D8 ANZEIT:C4"));
			using (AI_Umlager umlager = new AI_Umlager())
			{
				string strNr;
				// Creates a request for 3 pieces of size 2 between branches 1 and 2. Creating it
				// does not touch stock.
				Assert.True(umlager.erzeugeWarenverschiebung("000100", 1, 2, new[] { 0, 3 }, AI_Umlager.ArtAnforder, false, out strNr, true, false, new DateTime(2025, 3, 10, 9, 0, 0)));
				Assert.Equal(5, Bestand("001", 2));

				Assert.True(umlager.versendeAnforderungen("000100", strNr, 2, "LS-1", new DateTime(2025, 3, 11)));
				Assert.True(umlager.versendeAnforderungen("000100", strNr, 2, "LS-1", new DateTime(2025, 3, 11), 2));
				// After both send calls the sent quantity for size index 1, which is size 2, is 3,
				// and branch 001's stock is still 5.
				Assert.Equal(3, umlager.VersandteAnforderungen("000100", "001")[1]);
				Assert.Equal(5, Bestand("001", 2));

				// The receipt of 3 pieces moves them from 001 (5 to 2) to 002 (0 to 3), clears the
				// sent quantity and sets the header status to ER.
				Assert.True(umlager.EingangAnforderungen("000100", strNr, 2, "WE-1", new DateTime(2025, 3, 12), 3));
				Assert.Equal(2, Bestand("001", 2));
				Assert.Equal(3, Bestand("002", 2));
				Assert.Equal(0, umlager.VersandteAnforderungen("000100", "001")[1]);
				Assert.Equal(new List<string> { "ER" }, Saetze("WV_KOPF", "STATUS"));
			}
		}

		[Fact]
		public void VerkaufWirdGebuchtUndStorniert()
		{
			Verkaeufe();
			string strId;
			using (AI_Verkauf verkauf = new AI_Verkauf())
			{
				// The first booked sale gets ID 0000000001 and takes one piece of size 2 from
				// branch 001.
				strId = verkauf.durchfuehren(Verkauf(49.95));
				Assert.Equal("0000000001", strId);
				// Till, receipt number and position can be set after the sale is booked, and they
				// are stored on the same VERKAUF row.
				Assert.True(verkauf.setKasse("K01") && verkauf.setBelegNr(1234) && verkauf.setPos(1));
			}
			Assert.Equal(4, Bestand("001", 2));
			Assert.Equal(new List<string> { "49.95" }, Saetze("VERKAUF", "PREIS"));
			Assert.Equal(new List<string> { "10.00" }, Saetze("VERKAUF", "RABATT"));
			Assert.Equal(new List<string> { "1234" }, Saetze("VERKAUF", "BELEGNR"));
			Assert.Equal(new List<string> { "T" }, Saetze("VERKAUF", "GEBUCHT"));

			using (AI_Verkauf verkauf = new AI_Verkauf(long.Parse(strId)))
			{
				Assert.True(verkauf.istGueltig());
				Assert.Equal(new DateTime(2025, 3, 10, 14, 30, 0), verkauf.getDatumZeit());
				// stornieren deletes the VERKAUF row and gives the piece back, so stock returns to
				// 5.
				Assert.True(verkauf.stornieren());
				Assert.False(verkauf.istGueltig());
			}
			Assert.Equal(5, Bestand("001", 2));
			Assert.Empty(Saetze("VERKAUF", "ID"));
		}

		[Fact]
		public void StornoGebuchterVerkaufBleibtGespeichertIstAberNichtGueltig()
		{
			Verkaeufe();
			Tabelle(m_strDbf + "RCKNAHME", Felder(Beleg + " RUECKFIL:C3 V_DATUM:D8 VERK_ID:C10 REKLAM_NR:C10 VKSTORNO:N1"));
			using (AI_Verkauf verkauf = new AI_Verkauf())
			using (AI_Umtausch umtausch = new AI_Umtausch())
			{
				verkauf.durchfuehren(Verkauf(49.95));
				Assert.True(verkauf.istGueltig());
				// storno_buchen keeps the row with STORNO set and returns the piece to stock. The
				// sale then counts as invalid, so an exchange on it is refused.
				Assert.True(verkauf.storno_buchen());
				Assert.True(verkauf.IstPersistent());
				Assert.False(verkauf.istGueltig());
				Assert.False(umtausch.durchfuehren("12.03.2025", "2", verkauf));
			}
			Assert.Equal(new List<string> { "T" }, Saetze("VERKAUF", "STORNO"));
			Assert.Empty(Saetze("RCKNAHME", "ID"));
			Assert.Equal(5, Bestand("001", 2));
		}

		[Fact]
		public void UmtauschNimmtDenVerkaufInDerAnderenFilialeZurueck()
		{
			Verkaeufe();
			Tabelle(m_strDbf + "RCKNAHME", Felder(Beleg + " RUECKFIL:C3 V_DATUM:D8 VERK_ID:C10 REKLAM_NR:C10 VKSTORNO:N1"));
			using (AI_Verkauf verkauf = new AI_Verkauf())
			using (AI_Umtausch umtausch = new AI_Umtausch())
			{
				string strId = verkauf.durchfuehren(Verkauf(59.95));
				// Taking the sale back in branch 2 adds the piece to branch 002's stock and marks
				// the sale as exchanged. A second exchange of the same sale is refused.
				Assert.True(umtausch.durchfuehren("12.03.2025", "2", verkauf));
				Assert.True(umtausch.IstGebucht());
				Assert.Equal(strId, umtausch.getVerkaufID());
				Assert.True(verkauf.IstUmgetauscht());
				Assert.False(umtausch.durchfuehren("12.03.2025", "2", verkauf));
			}
			Assert.Equal(4, Bestand("001", 2));
			Assert.Equal(1, Bestand("002", 2));
			Assert.Equal(new List<string> { "002" }, Saetze("RCKNAHME", "RUECKFIL"));
			// The return row takes the sale's date, not the date of the exchange.
			Assert.Equal(new List<string> { "20250310" }, Saetze("RCKNAHME", "V_DATUM"));
		}

		[Fact]
		public void EtikettenFuerZweiArtikel()
		{
			Tabelle(m_strDbf + "ETIKETT", Felder("IARTNR:C6 ARTIKEL_NR:C20 GROESSE:C2 FILIALE:C3 ANZAHL:N4 EAN:C13 ART:C1 TEMP:L1 ERF_DAT:D8"));
			Tabelle(m_strDbf + "EAN_CODE", Felder("IARTNR:C6 GROESSE:C2 CODE:C13"), t => { t.Put("IARTNR", "000200"); t.Put("GROESSE", "03"); t.Put("CODE", "4006381333931"); });
			using (AI_Etiketten etiketten = new AI_Etiketten())
			{
				// Labels for sizes 1 and 2 with 1 and 2 pieces give two rows and return 3, the
				// total number of labels.
				Assert.Equal(3, etiketten.ErzeugeEtiketten("000100", "1", new ArrayList { 1, 2 }));
				// The temporary label for size 3 of 000200 takes its EAN from EAN_CODE. The 000100
				// labels have no EAN row and stay blank.
				Assert.Equal(1, etiketten.ErzeugeTempEtiketten("000200", "001", new ArrayList { 0, 0, 1 }, (sbyte)'N', true));
			}
			Assert.Equal(new List<string> { "SCHUH-100", "SCHUH-100", "STIEFEL-200" }, Saetze("ETIKETT", "ARTIKEL_NR"));
			Assert.Equal(new List<string> { "01", "02", "03" }, Saetze("ETIKETT", "GROESSE"));
			Assert.Equal(new List<string> { "1", "2", "1" }, Saetze("ETIKETT", "ANZAHL"));
			Assert.Equal(new List<string> { "", "", "4006381333931" }, Saetze("ETIKETT", "EAN"));
		}

		[Fact]
		public void ListeWirdUeberDenDruckStandInAlsPdfGedruckt()
		{
			string strDrucker = Path.Combine(m_strOrdner, "drucker");
			Directory.CreateDirectory(Path.Combine(strDrucker, "Buero"));
			File.WriteAllText(m_strDbf + "global.ini", "[WINDRUCK]\r\nDrucker=" + strDrucker + "\r\n");
			// An older print table in the non-default temp folder must not reach the printed list.
			Tabelle(AI_DruckBasis.getTmpDir(false) + "AUSW201", Felder("ALT:C20"), t => t.Put("ALT", "FRUEHERER-DRUCK"));
			string strTmp = AI_DruckBasis.getTmpDir();
			Tabelle(strTmp + "AUSW001", Felder("FILIALE:C3 UMSATZ:N10.2"), t => { t.Put("FILIALE", "001"); t.Put("UMSATZ", 1234.5); }, t => { t.Put("FILIALE", "002"); t.Put("UMSATZ", 99.9); });

			// Registers list "Umsatz" with its layout and printer "Buero". The PDF is written to
			// that printer's subfolder of the folder named in the INI.
			Assert.True(AI_DruckBasis.setWINDRUCKData("Umsatz", "Tagesumsatz.lst", "Buero", true));
			Assert.True(AI_DruckBasis.druckeListe("Umsatz", strTmp, false, "Umsatz je Filiale", "März 2025"));

			string[] gedruckt = Directory.GetFiles(Path.Combine(strDrucker, "Buero"), "*.pdf");
			Assert.Single(gedruckt);
			// The PDF text must contain the titles, the column names and both rows, with amounts
			// in two decimals.
			string strText = AI_PDF.getText(gedruckt[0]);
			foreach (string s in new[] { "Umsatz je Filiale", "März 2025", "FILIALE", "UMSATZ", "001", "1234.50", "002", "99.90" })
				Assert.Contains(s, strText);
			Assert.DoesNotContain("FRUEHERER-DRUCK", strText);
			// Printing to a printer name that has no folder ("Keller") fails.
			Assert.False(AI_DruckBasis.druckeListe("Umsatz", "Tagesumsatz", "Keller", "H", strTmp, false));
		}

		[Fact]
		public void WarenverschiebungAnUnbekannteFilialeWirdNichtAngelegt()
		{
			Tabelle(m_strDbf + "WV_KOPF", Felder("IARTNR:C6 VERSCHI_NR:C12 ART:C2 STATUS:C2 VONFIL:C3 ANFIL:C3 ERF_DAT:D8 ERF_ZEIT:C4 ERF_USER:C4 LASTUSER:C4 LIEF_DRUCK:L1"));
			using (AI_Umlager umlager = new AI_Umlager())
			{
				string strNr;
				// Branch 9 is not in FILIALEN, so no transfer is created: the number stays empty,
				// no header is written and stock is unchanged.
				Assert.False(umlager.erzeugeWarenverschiebung("000100", 1, 9, new[] { 0, 1 }, AI_Umlager.ArtUmlager, false, out strNr));
				Assert.Equal("", strNr);
			}
			Assert.Empty(Saetze("WV_KOPF", "VERSCHI_NR"));
			Assert.Equal(5, Bestand("001", 2));
		}

		[Fact]
		public void StornoEinesNichtVorhandenenVerkaufsScheitert()
		{
			Verkaeufe();
			// ID 4711 has no VERKAUF row, so the sale is invalid, it cannot be cancelled and stock
			// stays at 5.
			using (AI_Verkauf verkauf = new AI_Verkauf(4711L))
			{
				Assert.False(verkauf.istGueltig());
				Assert.False(verkauf.stornieren());
			}
			Assert.Equal(5, Bestand("001", 2));
		}
	}
}
