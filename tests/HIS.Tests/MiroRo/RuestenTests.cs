/*
 * Sets up a warehouse data folder with two branches, two articles of one size group, stock in
 * branch 001 and empty transfer and picking tables. It then drives branch requests through two
 * picking paths. Anfordern creates the requests, AI_UmlRuest picks and books them as one order and
 * prints delivery notes, and AI_SaisonRuest scans pieces of a later request at workstation 5.
 * Bestand and Gedruckt read the results back from ARTDAT and from the single PDF in the printer
 * folder. Gedruckt deletes that PDF, so each print must be read before the next one is made.
 */
using System;
using System.IO;
using MiroRo.BrisaTia;
using MiroRo.Umlagern;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// Branch requests picked in the warehouse 001 for branch 002, as a transfer picking order
	/// (AI_UmlRuest) and as the season picking of workstation 5 (AI_SaisonRuest), each up to its
	/// delivery note printed through the print stand-in.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class RuestenTests : JobDaten
	{
		/// <summary>
		/// Folder the print output goes to. Its subfolder Lager matches Standarddrucker in
		/// global.ini, and that is where Gedruckt looks for the PDF.
		/// </summary>
		private readonly string m_strDrucker;

		/// <summary>
		/// Each Tag names a table, an index tag and its key expression. Bestand's seek on
		/// IARTNR+FILIALE and the later lookups depend on these keys.
		/// </summary>
		public RuestenTests() : base(Tag("WV_KOPF", "WV_KOPF", "IARTNR+VERSCHI_NR"), Tag("WV_KOPF", "WV_LSFIL", "LIEF_STATI+VONFIL+ANFIL"),
			Tag("WV_POS", "WV_POS", "IARTNR+VERSCHI_NR+GROESSE"), Tag("WV_POS", "WV_GRDAT", "IARTNR+GROESSE+DTOS(ERLEDIGT)"),
			Tag("RUESTKOP", "RUESTKOP", "ID"), Tag("RUESTPOS", "RUESTPOS", "ID+LAGR_FIL+LAGR_ETAGE+LAGR_GANG+LAGR_REGAL+LAGR_FACH+IARTNR+GROESSE"),
			Tag("RUESTPOS", "RUESTWVP", "ID+IARTNR+VERSCHI_NR+GROESSE"), Tag("RUESTANF", "RUESTANF", "ID+LFD_NR"), Tag("ARTDAT", "ARTDAT", "IARTNR+FILIALE"))
		{
			m_strDrucker = Path.Combine(Ordner, "drucker");
			Directory.CreateDirectory(Path.Combine(m_strDrucker, "Lager"));
			// the user's and the workstation's global INI are one file here
			File.WriteAllText(Dbf + "global.ini", "[Einstellungen]\r\nStation=5\r\nLagerortErweitert=1\r\n[WINDRUCK]\r\nDrucker=" + m_strDrucker + "\r\nStandarddrucker=Lager\r\n");
			// Branch 001 is the sending warehouse and 002 the receiving branch; Anfordern passes
			// them as 1 and 2.
			Tab("FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30) }, t => t.Put("NUMMER", "001"), t => t.Put("NUMMER", "002"));
			// Both articles carry size group 7, which GROESSEN below fills with four size labels.
			Tab("ARTIKEL", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 11), F("GROESS", 'N', 3), F("LAGERORT", 'C', 20) },
				t => { t.Put("IARTNR", "000100"); t.Put("ARTIKEL_NR", "12345678901"); t.Put("GROESS", 7); },
				t => { t.Put("IARTNR", "000200"); t.Put("ARTIKEL_NR", "12345678902"); t.Put("GROESS", 7); });
			// four sizes, as the other job tests have them (the size count is read once per process)
			Tab("GROESSEN", new[] { F("GG", 'N', 4), F("TXT", 'C', 20), F("GR1", 'C', 4), F("GR2", 'C', 4), F("GR3", 'C', 4), F("GR4", 'C', 4) },
				t => { t.Put("GG", 7); t.Put("GR1", "38"); t.Put("GR2", "39"); t.Put("GR3", "40"); t.Put("GR4", "41"); });
			// Stock in branch 001: 000100 has 5 pieces in each of sizes 2 and 3, and 000200 has 4
			// in size 3. Branch 002 has no row, so Bestand starts from 0 there.
			Tab("ARTDAT", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("BGR1", 'N', 5), F("BGR2", 'N', 5), F("BGR3", 'N', 5), F("BGR4", 'N', 5) },
				t => { t.Put("IARTNR", "000100"); t.Put("FILIALE", "001"); t.Put("BGR2", 5); t.Put("BGR3", 5); },
				t => { t.Put("IARTNR", "000200"); t.Put("FILIALE", "001"); t.Put("BGR3", 4); });
			Tab("ART_LAGR", new[] { F("IARTNR", 'C', 6), F("FILIALE", 'C', 3), F("ETAGE", 'C', 2), F("GANG", 'C', 2), F("REGAL", 'C', 2), F("FACH", 'C', 2),
				F("GROESSE", 'N', 2), F("MENGE", 'N', 5), F("LAGERFIL", 'C', 3) });
			Tab("WV_KOPF", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("ART", 'C', 2), F("STATUS", 'C', 2), F("VONFIL", 'C', 3), F("ANFIL", 'C', 3),
				F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4), F("LIEF_NR", 'C', 12), F("LIEF_DAT", 'D', 8),
				F("LIEF_DRUCK", 'L', 1), F("LIEF_STATI", 'C', 3), F("RECH_NR", 'C', 12), F("RECH_DAT", 'D', 8), F("RUEST_ID", 'C', 6) });
			Tab("WV_POS", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE_SOLL", 'N', 5), F("MENGE_IST", 'N', 5),
				F("ERLEDIGT", 'D', 8), F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4), F("ERF_USER", 'C', 4), F("LASTUSER", 'C', 4) });
			Tab("WV_ANFOR", new[] { F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE", 'N', 5), F("ABDATUM", 'D', 8), F("ANDATUM", 'D', 8) });
			// Starts without rows, and the test expects the first picking order made in it to get
			// ID 1.
			Tab("RUESTKOP", new[] { F("ID", 'C', 6), F("LAGER", 'C', 3), F("FILIALE", 'C', 3), F("ETAGE", 'C', 2), F("STATION", 'C', 3), F("STATUS", 'C', 1),
				F("FERTIG", 'C', 1), F("ANZ_ARTI", 'N', 5), F("MENGE_GES", 'N', 6), F("MENGEOFFEN", 'N', 6), F("LASTUSER", 'C', 4), F("ERFDAT", 'D', 8), F("ERFZEIT", 'C', 6) });
			Tab("RUESTPOS", new[] { F("ID", 'C', 6), F("LAGR_FIL", 'C', 3), F("LAGR_ETAGE", 'C', 2), F("LAGR_GANG", 'C', 2), F("LAGR_REGAL", 'C', 2), F("LAGR_FACH", 'C', 2),
				F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("MENGE_SOLL", 'N', 5), F("MENGE_IST", 'N', 5), F("ARTIKEL_NR", 'C', 20),
				F("GROESS_BEZ", 'C', 6), F("WVART", 'C', 2), F("LAGER", 'C', 3), F("STATUS", 'C', 1) });
			Tab("RUESTANF", new[] { F("ID", 'C', 6), F("LFD_NR", 'C', 5), F("IARTNR", 'C', 6), F("VERSCHI_NR", 'C', 12), F("GROESSE", 'C', 2), F("ERF_DAT", 'D', 8), F("ERF_ZEIT", 'C', 4) });
			Tab("ETIKETT", new[] { F("IARTNR", 'C', 6), F("ARTIKEL_NR", 'C', 20), F("GROESSE", 'C', 2), F("FILIALE", 'C', 3), F("ANZAHL", 'N', 4), F("EAN", 'C', 13),
				F("ART", 'C', 1), F("TEMP", 'L', 1), F("ERF_DAT", 'D', 8) });
			Tab("EAN_CODE", new[] { F("IARTNR", 'C', 6), F("GROESSE", 'C', 2), F("CODE", 'C', 13) });
		}

		/// <summary>
		/// Creates a request transfer from branch 1 to branch 2 at a fixed time, with one quantity
		/// per size position in order. It fails the test if creation fails and returns the new
		/// transfer number.
		/// </summary>
		private static string Anfordern(AI_Umlager umlager, string strIArtNr, params int[] menge)
		{
			string strNr;
			Assert.True(umlager.erzeugeWarenverschiebung(strIArtNr, 1, 2, menge, AI_Umlager.ArtAnforder, true, out strNr, true, false, new DateTime(2025, 3, 10, 9, 0, 0)));
			return strNr;
		}

		/// <summary>
		/// Returns the stock of one size in one branch from column BGR plus the size number, or 0
		/// when ARTDAT has no row for that article and branch.
		/// </summary>
		private static int Bestand(string strIArtNr, string strFiliale, int iGroesse)
		{
			using (DBDatei d = new DBDatei("ARTDAT"))
			{
				d.select("ARTDAT");
				return d.HISSeek(strIArtNr + strFiliale) == 0 ? d.GetInt("BGR" + iGroesse) : 0;
			}
		}

		private string Gedruckt()
		{
			// Assert.Single fails unless exactly one PDF was printed since the last call.
			string[] pdf = Directory.GetFiles(Path.Combine(m_strDrucker, "Lager"), "*.pdf");
			string strText = AI_PDF.getText(Assert.Single(pdf));
			// Deleting the file lets the next call find only the next print.
			File.Delete(pdf[0]);
			return strText;
		}

		[Fact]
		public void AnforderungenWerdenGeruestetUndMitLieferscheinGedruckt()
		{
			string strNr1, strNr2, strNr3;
			using (AI_Umlager umlager = new AI_Umlager())
			{
				// Quantities 0, 2 and 1 for sizes 1 to 3 give 3 pieces, and the second request
				// adds 1 piece of size 2.
				strNr1 = Anfordern(umlager, "000100", 0, 2, 1);
				strNr2 = Anfordern(umlager, "000100", 0, 1);
			}

			// the transfer picking order takes both open requests
			int iId = AI_UmlRuest.createRuestAuftrag("001", "002", null, new[] { AI_Umlager.ArtAnforder });
			Assert.Equal(1, iId);
			using (AI_UmlRuest ruest = new AI_UmlRuest(iId))
			{
				// 3 + 1 pieces from the two requests give 4.
				Assert.Equal(4, ruest.getMengeGes());
				foreach (AI_UmlRuest.structRuestPos pos in ruest.getPositionen())
				{
					// Works on a copy that reports the full target quantity as picked.
					AI_UmlRuest.structRuestPos gerueestet = pos;
					gerueestet.m_iIst = pos.m_iSoll;
					Assert.True(ruest.aktualisierePosition(gerueestet, AI_UmlRuest.STATPOS_ERLEDIGT));
				}
				Assert.Equal(0, ruest.getMengeOffen(true));
				Assert.True(ruest.buche(false));
				// The test expects 2, one for each of the two requests.
				Assert.Equal(2, ruest.druckeLieferscheine("", "", "", true));
				Assert.Equal(AI_UmlRuest.STATKOPF_GEDRUCKT, ruest.getStatus(true));
			}
			string strLieferschein = Gedruckt();
			foreach (string s in new[] { "Lieferschein", strNr1, strNr2, "12345678901" })
				Assert.Contains(s, strLieferschein);
			// Both requests of 000100 got a delivery note number dated today.
			Assert.Equal(2, Zaehle("WV_KOPF", d => d.GetTrim("IARTNR") == "000100" && d.GetTrim("LIEF_NR") != "" && d.GetDatum("LIEF_DAT") == DateTime.Today));
			// A known article with a transfer number that no WV_KOPF row carries prints nothing
			// and returns false.
			Assert.False(AI_Umlager.druckeLieferscheine("", "", "", new[] { "000100" + "999999999999" }, "Ruest", true, 1));

			// the season picking of workstation 5 scans the two pieces of a request of 000200
			using (AI_Umlager umlager = new AI_Umlager())
				strNr3 = Anfordern(umlager, "000200", 0, 0, 2);
			using (AI_SaisonRuest saison = new AI_SaisonRuest())
			{
				// The ID comes from Station=5 in global.ini.
				Assert.Equal(5, saison.getId());
				string strAnFil = null;
				Assert.Equal(0, saison.addAufnahme("001", "000200", "3", ref strAnFil));
				Assert.Equal("002", strAnFil);
				Assert.Equal(0, saison.addAufnahme("001", "000200", "3", ref strAnFil));
				// A third piece is more than the request's two and returns 1, so only two scans
				// count.
				Assert.Equal(1, saison.addAufnahme("001", "000200", "3", ref strAnFil));
				Assert.Equal(2, saison.getAnzahlAufnahmen());
				Assert.Equal(1, saison.druckeLieferscheine("001", "", "", ""));
			}
			// In size 3, branch 001 drops from 4 to 2 and branch 002 rises from 0 to 2.
			Assert.Equal(2, Bestand("000200", "001", 3));
			Assert.Equal(2, Bestand("000200", "002", 3));
			Assert.Equal(1, Zaehle("WV_KOPF", d => d.GetTrim("VERSCHI_NR") == strNr3 && d.GetStr("STATUS") == AI_Umlager.StatErldigt));
			// One label row per scanned piece, in the receiving branch.
			Assert.Equal(2, Zaehle("ETIKETT", d => d.GetTrim("IARTNR") == "000200" && d.GetTrim("FILIALE") == "002"));
			strLieferschein = Gedruckt();
			foreach (string s in new[] { "Lieferschein", strNr3, "12345678902" })
				Assert.Contains(s, strLieferschein);
			// The earlier print was deleted, so this PDF holds only the season picking's note.
			Assert.DoesNotContain(strNr1, strLieferschein);
		}
	}
}
