/*
 * Each test logs user 1 on, builds the branch, company, legal-form and till tables with till 001,
 * and opens that till's ELSTER screen. It sets text boxes, presses Uebernehmen, closes the screen,
 * and then loads the till again through AI_Kasse to check what was stored. The form must be shown
 * before its controls are looked up by name. The click must come before Close, because only the
 * click writes the record.
 */
using System.Windows.Forms;
using global::HisGui.ELSTER;
using MiroRo.Basisdaten;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// A till's ELSTER data edited on its screen is written to the till's record. Runs under
	/// Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ElsterKasseTests : HisGuiOrdner
	{
		[Fact]
		public void KassendatenWerdenUebernommen()
		{
			Benutzer();
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 3) }, t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); t.Put("FIRMA", "001"); });
			Tabelle(m_strDbf + "FIRMEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "001"); t.Put("MANDANT", "01"); });
			// The legal-form table exists but is empty.
			Tabelle(m_strDbf + "RECHTSFO", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 60) });
			FIELD4INFONet[] kasse = { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("NAME", 'C', 30), F("ANSCHAFFDT", 'C', 8), F("INBETR_DAT", 'C', 8),
				F("AUSSERBDAT", 'C', 8), F("AUSSERBGRD", 'C', 60), F("EINLAG_FIL", 'C', 3), F("EINLAG_DAT", 'C', 8), F("HW_MANUELL", 'C', 60),
				F("ELST_ABWFA", 'C', 60), F("ELST_BEMER", 'C', 60) };
			Tabelle(m_strDbf + "FILSTAT", kasse, t => { t.Put("KASSE", "001"); t.Put("FILIALE", "001"); t.Put("NAME", "Kasse Zentrale"); });

			using (frmELSTER_Kasse frm = new frmELSTER_Kasse("001", ""))
			{
				frm.Show();
				// The date is typed as day.month.year without leading zeros. The assertion expects
				// it stored as year, month and day with padded digits and no separators.
				Bediener.Control<TextBox>(frm, "txtAnschaffungDatum").Text = "3.5.2024";
				Bediener.Control<TextBox>(frm, "txtHardwareHerstellerModellManuell").Text = "Dell Inspiron 1720";
				Bediener.Control<Button>(frm, "btnUebernehmen").PerformClick();
				frm.Close();
			}

			// Reads the till back with a new object after the form has been disposed, so the
			// values come from the stored record and not from the screen.
			using (AI_Kasse k = AI_Kasse.getObject("001", true))
			{
				Assert.Equal("20240503", k.getAnschaffungDatumISO());
				Assert.Equal("Dell Inspiron 1720", k.getHardwareHerstellerModellManuell());
			}
		}

		/// <summary>
		/// Without a default owner company the alternative company is neither shown nor read, so
		/// saving the till must keep the one stored in its record.
		/// </summary>
		[Fact]
		public void AbweichendeFirmaBleibtOhneInhaberFirmaErhalten()
		{
			Benutzer();
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("FIRMA", 'C', 3) }, t => { t.Put("NUMMER", "001"); t.Put("FIRMA", "001"); });
			Tabelle(m_strDbf + "FIRMEN", new[] { F("NUMMER", 'C', 3), F("NAME1", 'C', 30), F("MANDANT", 'C', 2) }, t => { t.Put("NUMMER", "001"); t.Put("MANDANT", "01"); });
			Tabelle(m_strDbf + "RECHTSFO", new[] { F("NUMMER", 'N', 3), F("TEXT", 'C', 60) });
			FIELD4INFONet[] kasse = { F("KASSE", 'C', 3), F("FILIALE", 'C', 3), F("NAME", 'C', 30), F("ANSCHAFFDT", 'C', 8), F("INBETR_DAT", 'C', 8),
				F("AUSSERBDAT", 'C', 8), F("AUSSERBGRD", 'C', 60), F("EINLAG_FIL", 'C', 3), F("EINLAG_DAT", 'C', 8), F("HW_MANUELL", 'C', 60),
				F("ELST_ABWFA", 'C', 60), F("ELST_BEMER", 'C', 60) };
			// The till already holds "02" in ELST_ABWFA before the screen opens.
			Tabelle(m_strDbf + "FILSTAT", kasse, t => { t.Put("KASSE", "001"); t.Put("FILIALE", "001"); t.Put("ELST_ABWFA", "02"); });

			using (frmELSTER_Kasse frm = new frmELSTER_Kasse("001", ""))
			{
				frm.Show();
				Bediener.Control<TextBox>(frm, "txtHardwareHerstellerModellManuell").Text = "Dell Inspiron 1720";
				Bediener.Control<Button>(frm, "btnUebernehmen").PerformClick();
				frm.Close();
			}

			using (AI_Kasse k = AI_Kasse.getObject("001", true))
			{
				Assert.Equal("Dell Inspiron 1720", k.getHardwareHerstellerModellManuell());
				Assert.Equal("02", k.getELSTER_MeldungAbwFirma());
			}
		}
	}
}
