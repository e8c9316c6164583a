/*
 * Edits back-office settings through the named controls of frmBackOfficeSettings_Edit and
 * frmVerbuchungOptionenVK, presses OK, and reads the INI back through
 * AI_BackOfficeSettings.leseINI to check what was stored. Each test writes a MANDANT table with
 * client 01, and some write a starting INI first. The last test only reads, checking that the
 * global AutoErlAnfMitAusgangDatum applies to a client without its own value.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::HisGui.BackOffice;
using MiroRo.BackOffice;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The back office's settings edited on their screen are written to the INI and read back
	/// from it (a client's own value only after "Übernehmen" for that client). Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class BackOfficeSettingsTests : HisGuiOrdner
	{
		[Fact]
		public void EinstellungenWerdenGespeichertUndWiederGelesen()
		{
			Benutzer();
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30) }, t => t.Put("NUMMER", "01"));
			// the texts of the goods-in overdelivery modes, each led by its mode number
			string[] vstrModi = { "00 - OhneDispo", "01 - AeltesteDispo", "02 - NeuesteDispo", "03 - GenaueDispomenge", "10 - AeltesteDispoOderOhneDispo", "20 - NeuesteDispoOderOhneDispo" };
			// Six rows with PROGNR 2 and DLGNR 24 get text numbers 19 to 24. Each Select element
			// has its own i, so every lambda writes its own mode text. The cast builds the
			// delegate array that Tabelle takes.
			Tabelle(m_strDbf + "HISTEXT", new[] { F("PROGNR", 'N', 6), F("DLGNR", 'N', 4), F("TXTNR", 'N', 6), F("TEXT", 'C', 254) },
				System.Linq.Enumerable.Range(0, 6).Select(i => (System.Action<global::TaldeVik.DBDatei>)(t => { t.Put("PROGNR", 2); t.Put("DLGNR", 24); t.Put("TXTNR", 19 + i); t.Put("TEXT", vstrModi[i]); })).ToArray());
			string strIni = Path.Combine(m_strDbf, "HISXChangeMaster.INI");

			using (frmBackOfficeSettings_Edit frm = new frmBackOfficeSettings_Edit(strIni))
			{
				frm.Show();
				Bediener.Control<CheckBox>(frm, "chkVK_PraemieVonKasse").Checked = true;
				Bediener.Control<NumericUpDown>(frm, "nudVK_FehlerBuchen").Value = 7;
				Bediener.Control<RadioButton>(frm, "radWV_BestandAusAlternativFilialen_2").Checked = true;
				Bediener.Control<NumericUpDown>(frm, "nudWV_AutoErlAnfOhneAusgangTage").Value = 14;
				// The client button is clicked before OK so that the value 14 is stored for client
				// 01.
				Bediener.Control<Button>(frm, "btnMandantenSettingsOK").PerformClick();
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
			}

			AI_BackOfficeSettings gelesen = new AI_BackOfficeSettings(strIni);
			gelesen.leseINI();
			Assert.True(gelesen.VK_PraemieVonKasse);
			Assert.Equal(7, gelesen.VK_FehlerBuchen);
			// The second alternative-branch radio button is expected to be stored as
			// InVonFilialeVerschieben.
			Assert.Equal(AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.InVonFilialeVerschieben, gelesen.WV_BestandAusAlternativFilialen);
			Assert.Equal(14, gelesen.getWV_AutoErlAnfOhneAusgangTage("01"));
		}

		/// <summary>
		/// A stored overdelivery mode that no list entry shows leaves the list empty; OK still
		/// saves the other settings and keeps that mode.
		/// </summary>
		[Fact]
		public void UnbekannterUeberlieferungsModusHaeltSpeichernNichtAuf()
		{
			Benutzer();
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30) }, t => t.Put("NUMMER", "01"));
			string strIni = Path.Combine(m_strDbf, "HISXChangeMaster.INI");
			// Mode 5 is not one of the listed modes 00, 01, 02, 03, 10 and 20.
			File.WriteAllText(strIni, "[Wareneingang]\r\nModusUeberlieferung=5\r\n");

			using (frmBackOfficeSettings_Edit frm = new frmBackOfficeSettings_Edit(strIni))
			{
				frm.Show();
				Bediener.Control<NumericUpDown>(frm, "nudVK_FehlerBuchen").Value = 7;
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
			}

			AI_BackOfficeSettings gelesen = new AI_BackOfficeSettings(strIni);
			gelesen.leseINI();
			Assert.Equal(7, gelesen.VK_FehlerBuchen);
			// The unknown mode 5 is expected to be written back unchanged.
			Assert.Equal(5, (int)gelesen.WE_ModusUeberlieferung);
		}

		/// <summary>
		/// In the sales posting options (with write allowed) the posting-limit box alone clears
		/// the stored limit; unchecking the faulty-sales box keeps it.
		/// </summary>
		[Fact]
		public void BuchungsgrenzeWirdNurMitIhremKaestchenGeloescht()
		{
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30) }, t => t.Put("NUMMER", "01"));
			string strIni = Path.Combine(m_strDbf, "HISXChangeMaster.INI");
			File.WriteAllText(strIni, "[Verkauf]\r\nFehlerBuchen=30\r\nFehlerhafteVerkaeufeBuchen=1\r\n");
			// One reader is built and leseINI is called after each pass. The asserts rely on each
			// call reading the current file.
			AI_BackOfficeSettings gelesen = new AI_BackOfficeSettings(strIni);

			using (frmVerbuchungOptionenVK frm = new frmVerbuchungOptionenVK(strIni, true, true, true, true))
			{
				frm.Show();
				Bediener.Control<CheckBox>(frm, "chkFehlerhafteVerkaeufeBuchen").Checked = false;
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
			}
			// Unchecking faulty sales is expected to clear only that flag and keep the limit of
			// 30.
			gelesen.leseINI();
			Assert.False(gelesen.VK_FehlerhafteVerkaeufeBuchen);
			Assert.Equal(30, gelesen.VK_FehlerBuchen);

			// The INI is reset to the same starting values, so the second pass changes only the
			// posting-limit box.
			File.WriteAllText(strIni, "[Verkauf]\r\nFehlerBuchen=30\r\nFehlerhafteVerkaeufeBuchen=1\r\n");
			using (frmVerbuchungOptionenVK frm = new frmVerbuchungOptionenVK(strIni, true, true, true, true))
			{
				frm.Show();
				Bediener.Control<CheckBox>(frm, "chkBuchungsgrenzeBeachten").Checked = false;
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
			}
			// Unchecking the posting-limit box is expected to set the limit to 0 and keep faulty
			// sales on.
			gelesen.leseINI();
			Assert.True(gelesen.VK_FehlerhafteVerkaeufeBuchen);
			Assert.Equal(0, gelesen.VK_FehlerBuchen);
		}

		[Fact]
		public void GlobalesAutoErlAnfMitAusgangDatumGiltAuchFuerDenMandantenOhneEigenenWert()
		{
			Tabelle(m_strDbf + "MANDANT", new[] { F("NUMMER", 'C', 2), F("NAME", 'C', 30) }, t => t.Put("NUMMER", "01"));
			string strIni = Path.Combine(m_strDbf, "HISXChangeMaster.INI");
			// Only the global value is set; the INI has no entry for client 01.
			File.WriteAllText(strIni, "[Warenverschiebung]\r\nAutoErlAnfMitAusgangDatum=2\r\n");

			AI_BackOfficeSettings gelesen = new AI_BackOfficeSettings(strIni);
			gelesen.leseINI();
			Assert.Equal(AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus.LetzterWarenausgang, gelesen.WV_AutoErlAnfMitAusgangDatum);
			// Client 01 has no value of its own, so it is expected to get the global mode,
			// LetzterWarenausgang.
			Assert.Equal(AI_BackOfficeSettings.WV_AutoErlAnfMitAusgangDatummodus.LetzterWarenausgang, gelesen.getWV_AutoErlAnfMitAusgangDatum("01"));
		}
	}
}
