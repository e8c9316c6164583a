/*
 * Tests how AI_POSXChange books till sale and voucher messages into VERKTEMP and GUTSTEMP. The
 * errorcode and resend flag of each answer tell the till whether to send again. The constructor
 * registers the tags and creates BELEGB with a row for branch 001 plus empty VERKTEMP and
 * GUTSTEMP. Verkauf builds a sale message for till 001 with a given receipt and, if wanted, a
 * receipt it cancels. The tests cover direct bookings, a failed booking through IPCServer, and a
 * voucher booking, a voucher query and a stock query over a NetTcp IPC connection on a free local
 * port.
 */
using System;
using System.Collections.Generic;
using HisCloudLib.Basis;
using HisCloudLib.POSXChange;
using MiroRo.IPC;
using MiroRo.POSXChange;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// Till messages booked into VERKTEMP and GUTSTEMP by AI_POSXChange, directly and
	/// through the IPC server and client (NetTcp on 127.0.0.1: Mono's WCF has no named pipes).
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class POSXChangeTests : JobOrdner
	{
		public POSXChangeTests()
		{
			// Each triple is table, tag and key expression. GUTSTEMP gets two tags: one by till,
			// receipt and position, the other by voucher number and voucher till.
			Dictio("VERKTEMP", "VERKTEMP", "KASSE+BELEGNR+POS+AUSWAHLNR+AUSWAHLPOS",
				"GUTSTEMP", "GUTSTEMP", "KASSE+BELEGNR+POS",
				"GUTSTEMP", "GUTSTGUT", "GUT_NUMMER+GUT_KASSE");
			Tabelle(m_strDbf + "BELEGB", new[] { F("FILIALE", 'C', 3), F("VERBUCHT", 'N', 6), F("LAUFBUCH", 'C', 8), F("WEINGBUCH", 'N', 6), F("WV_BUCH", 'N', 6), F("KUMLDAT", 'C', 8), F("KUMLZEIT", 'C', 6) },
				t => { t.Put("FILIALE", "001"); t.Put("VERBUCHT", 10); });
			Tabelle(m_strDbf + "VERKTEMP", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("ART", 'N', 2), F("BELEGNR", 'C', 6), F("POS", 'C', 3), F("DATUM", 'D', 8),
				F("ZEIT", 'C', 5), F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("MENGE", 'N', 4), F("PREIS", 'N', 10, 2), F("WAEHRUNG", 'C', 3), F("PERSNR", 'N', 4),
				F("KUND_NR", 'C', 6), F("REDGRUND_P", 'N', 2), F("REDGRUND_V", 'N', 2), F("AUSWAHLNR", 'C', 8), F("AUSWAHLPOS", 'C', 3), F("STORNIERT", 'L', 1),
				F("IMP_DATUM", 'C', 8), F("IMP_ZEIT", 'C', 6), F("AZ", 'C', 4), F("AZDAT", 'C', 8) });
			Tabelle(m_strDbf + "GUTSTEMP", new[] { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("BELEGNR", 'C', 6), F("POS", 'C', 3), F("GUT_NUMMER", 'C', 10), F("GUT_KASSE", 'C', 3),
				F("GUT_ART", 'N', 2), F("BEW_ART", 'C', 2), F("BETRAG", 'N', 10, 2), F("WAEHRUNG", 'C', 3), F("DATUM", 'D', 8), F("ZEIT", 'C', 5), F("PERSNR", 'C', 4),
				F("KUND_NR", 'C', 6), F("NUMMER_EXT", 'C', 20), F("BARAUS", 'C', 1), F("TEILEINLOE", 'C', 1), F("AUFLADBAR", 'C', 1), F("GUELT_AB", 'D', 8), F("GUELT_BIS", 'D', 8),
				F("MWSTCODE", 'N', 2), F("MWST", 'N', 6, 2), F("STORNIERT", 'L', 1), F("IMP_DATUM", 'C', 8), F("IMP_ZEIT", 'C', 6), F("AZ", 'C', 4), F("AZDAT", 'C', 8) });
		}

		/// <summary>
		/// All fields are filled, with empty selection fields and an empty cancelled receipt by
		/// default, so a test only changes what it checks.
		/// </summary>
		private static Meldung_VerkTemp Verkauf(string strBelegNr, string strStorno = "") => new Meldung_VerkTemp
		{
			Dateiname = "VK001_" + strBelegNr, Kasse = "001", Filiale = "001", Art = "1", BelegNr = strBelegNr, Pos = "1", StornoBelegNr = strStorno,
			AuswahlNr = "", AuswahlPos = "", Datum = "14.03.2025", Zeit = "10:15", IArtNr = "123456", Groesse = "4", Menge = 1, Preis = 89.95,
			Waehrung = "EUR", PersNr = 7, KundeNr = 42
		};

		[Fact]
		public void VerkaufDerKasseStehtInVERKTEMPUndWirdStorniert()
		{
			Antwort_Meldung antwort;
			// A successful booking answers without resend and echoes the message's Dateiname.
			AI_POSXChange.bucheVERKTEMP(Verkauf("11"), out antwort);
			Assert.Equal((int)Errorcode.ERR_NO_DB_ERROR, antwort.errorcode);
			Assert.False(antwort.resend);
			Assert.Equal("VK001_11", antwort.Dateiname);
			// Neither repeating receipt 11 nor sending receipt 9 adds a row; VERKTEMP holds one
			// record afterwards.
			AI_POSXChange.bucheVERKTEMP(Verkauf("11"), out antwort);
			AI_POSXChange.bucheVERKTEMP(Verkauf("9"), out antwort);

			using (DBDatei vt = new DBDatei("VERKTEMP"))
			{
				Assert.Equal(1, vt.recCount());
				vt.go(1);
				// The key fields are zero-padded to their widths: till 001, receipt 11 as 000011
				// and position 1 as 001 give 001000011001.
				Assert.Equal("001000011001", vt.GetStr("KASSE") + vt.GetStr("BELEGNR") + vt.GetStr("POS"));
				// The dd.MM.yyyy date string is stored as a date, and the numeric fields are
				// padded like the key: size 4 as 04, customer 42 as 000042.
				Assert.Equal(new DateTime(2025, 3, 14), vt.GetDatum("DATUM"));
				Assert.Equal("04", vt.GetStr("GROESSE"));
				Assert.Equal(89.95, vt.GetDouble("PREIS"));
				Assert.Equal("000042", vt.GetStr("KUND_NR"));
				Assert.Equal(7, vt.GetInt("PERSNR"));
				Assert.False(vt.GetBool("STORNIERT"));
			}

			// Receipt 12 names receipt 11 as cancelled, which sets STORNIERT on the existing row
			// rather than only adding a new one.
			AI_POSXChange.bucheVERKTEMP(Verkauf("12", "11"), out antwort);
			Assert.Equal((int)Errorcode.ERR_NO_DB_ERROR, antwort.errorcode);
			using (DBDatei vt = new DBDatei("VERKTEMP"))
			{
				vt.go(1);
				Assert.True(vt.GetBool("STORNIERT"));
			}

			Meldung_VerkTemp fremd = Verkauf("13");
			fremd.Kasse = "002";
			// Till 002 is not found, and the answer asks the till to resend.
			AI_POSXChange.bucheVERKTEMP(fremd, out antwort);
			Assert.Equal((int)Errorcode.ERR_KASSE_NICHT_GEFUNDEN, antwort.errorcode);
			Assert.True(antwort.resend);
		}

		[Fact]
		public void MisslungeneBuchungMeldetDerIPCServerZumNeusenden()
		{
			Meldung_VerkTemp ohneDatum = Verkauf("11");
			ohneDatum.Datum = "";
			// The server catches the failure of a message without a date and returns it as an
			// unknown error with resend set.
			Antwort_Meldung antwort = new IPCServer().POSXChange_bucheVERKTEMP(ohneDatum);
			Assert.Equal((int)Errorcode.ERR_UNBEKANNTER_FEHLER, antwort.errorcode);
			Assert.True(antwort.resend);
		}

		[Fact]
		public void GutscheinBuchungGehtUeberDenIPCServerUndKommtZurueck()
		{
			// A fresh port per run keeps parallel or repeated runs from colliding on the endpoint.
			string strAdresse = "//127.0.0.1:" + FreierPort() + "/POSXChange";
			// Constructing IPCStartServer starts listening; the client below talks to it over the
			// same address.
			new IPCStartServer(strAdresse);
			ICPClient client = new ICPClient(strAdresse);

			// The voucher movement carries a negative amount, which the query must return
			// unchanged.
			Antwort_Meldung antwort = client.POSXChange_bucheGUTSTEMP(new Meldung_GutsTemp
			{
				Dateiname = "GS001_11", Kasse = "001", Filiale = "001", BelegNr = "11", Pos = "2", StornoBelegNr = "", GutscheinNummer = "4711000815", GutscheinKasse = "003",
				GutscheinArt = 1, BewegungArt = 2, Betrag = -25, Waehrung = "EUR", Datum = "14.03.2025", Zeit = "10:16", PersNr = "7", NummerExtern = "",
				Barauszahlbar = "0", Teileinloesbar = "1", Aufladbar = "0", GueltigAb = "", GueltigBis = "31.12.2027", MwStCode = 0, MwSt = 0
			});
			Assert.Equal((int)Errorcode.ERR_NO_DB_ERROR, antwort.errorcode);
			Assert.Equal("GS001_11", antwort.Dateiname);

			// Queries by voucher number and voucher till through the GUTSTGUT key. The parameters
			// name till 002 and exclude the querying till.
			Antwort_Abfrage_GutscheinBuchungen buchungen = client.POSXChange_holeGutscheinBuchungen(new Abfrage_GutscheinBuchungen
			{
				GutscheinNummer = "4711000815", GutscheinKasse = "003", KassenVerbuchungsstand = new List<KasseVerbuchungsstand>(),
				AbfrageParameter = new List<Abfrage_Parameter> { new Abfrage_Parameter { Name = "Kasse", Datentyp = 0, Wert = "002" }, new Abfrage_Parameter { Name = "MitAbfrageKasse", Datentyp = 1, Wert = "false" } }
			});
			Assert.Equal((int)Errorcode.ERR_NO_DB_ERROR, buchungen.errorcode);
			// The single booking comes back with the till that booked it, its amount and its date
			// string as sent.
			GutscheinBuchung b = Assert.Single(buchungen.GutscheinBuchungen);
			Assert.Equal("001", b.Kasse);
			Assert.Equal(-25, b.Betrag);
			Assert.Equal("14.03.2025", b.Datum);

			// These tables are created after the server started, and the stock query still reads
			// them.
			Tabelle(m_strDbf + "ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11) }, t => t.Put("IARTNR", "000100"));
			Tabelle(m_strDbf + "ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 5), F("BGR2", 'N', 5), F("BGR3", 'N', 5), F("BGR4", 'N', 5) },
				t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("BGR3", 3); t.Put("BGR4", 4); });
			// For branch 001, article 000100 and size position 3, the result is BGR3's 3, not
			// BGR4's 4.
			Assert.Equal(3, client.getBestand("001", "000100", 3));
		}
	}
}
