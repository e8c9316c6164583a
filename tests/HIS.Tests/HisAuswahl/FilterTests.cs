/*
 * Drives frmFilter in filter mode for client 01 through its named controls. The pick dialog it
 * opens is answered by Waehle. Daten sets up the user, branches 001 and 003, and customer 000042
 * of client 01. The first test sets every filter part, confirms, checks filterData and
 * HISAUSWAHL.INI, and then checks that a second form shows the same choices again. The second test
 * starts from an INI naming customer 000099, who is missing from KUNDEN.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using HisAuswahlNet;
using HIS.Tests.HisGui;
using MiroRo.KundAuswahl;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisAuswahl
{
	/// <summary>
	/// The customer-selection filter (002's frmFilter) keeps what was chosen in HISAUSWAHL.INI of
	/// the user folder and shows it again when it is opened next; a stored customer that is not in
	/// KUNDEN is not taken. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class FilterTests : HisGuiOrdner
	{
		private void Daten()
		{
			Benutzer();
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10), F("ANZ_POS", 'C', 3) },
				t => { t.Put("NUMMER", "001"); t.Put("KURZ", "Zentrale"); t.Put("ANZ_POS", "2"); },
				t => { t.Put("NUMMER", "003"); t.Put("KURZ", "Sued"); t.Put("ANZ_POS", "1"); });
			Tabelle(m_strDbf + "KUNDEN", new[] { F("MANDANT", 'C', 2), F("NUMMER", 'C', 6), F("NAME1", 'C', 30), F("NAME2", 'C', 30), F("ORT", 'C', 30) },
				t => { t.Put("MANDANT", "01"); t.Put("NUMMER", "000042"); t.Put("NAME1", "Eva"); t.Put("NAME2", "Berger"); t.Put("ORT", "Kiel"); });
		}

		/// <summary>
		/// Chooses the row holding strWert in the open pick list and confirms it.
		/// </summary>
		private static void Waehle(string strWert)
		{
			// The handler must be registered before the button that opens the modal dialog is
			// clicked. Otherwise PerformClick would block with no one to answer.
			Bediener.Bediene(f => f.Name == "AI_SelektiereDlg", f =>
			{
				DataGridView dgv = Bediener.Control<DataGridView>(f, "dgvAuswahl");
				// Single throws unless exactly one row has a cell whose string value equals
				// strWert.
				dgv.Rows.Cast<DataGridViewRow>().Single(r => r.Cells.Cast<DataGridViewCell>().Any(c => (c.Value as string) == strWert)).Selected = true;
				Bediener.Control<Button>(f, "btnOK").PerformClick();
			});
		}

		[Fact]
		public void FilterWirdInHisauswahlIniGespeichertUndWiederGelesen()
		{
			Daten();
			AuswahlFilter filter;
			using (frmFilter frm = new frmFilter("01", (int)frmFilter.Modus.filter))
			{
				frm.Show();
				Bediener.Control<CheckBox>(frm, "chkStatusErledigt").Checked = false;
				Bediener.Control<RadioButton>(frm, "radVonZeitraum").PerformClick();
				Bediener.Control<DateTimePicker>(frm, "dtpVonZeitraum").Value = new DateTime(2025, 1, 2);
				Bediener.Control<DateTimePicker>(frm, "dtpBisZeitraum").Value = new DateTime(2025, 3, 4);
				Bediener.Control<RadioButton>(frm, "radFilialeAuswahl").PerformClick();
				// Waehle comes before the click on the next line because the dialog opened by that
				// click is modal.
				Waehle("003");
				Bediener.Control<Button>(frm, "btnFilialeAuswahl").PerformClick();
				Bediener.Control<RadioButton>(frm, "radKundeAuswahl").PerformClick();
				Waehle("000042");
				Bediener.Control<Button>(frm, "btnKundenauswahl").PerformClick();
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
				Assert.Equal(DialogResult.OK, frm.DialogResult);
				filter = frm.filterData;
			}
			// The selected branches are read by index up to Count.
			Assert.Equal(new[] { "003" }, Enumerable.Range(0, filter.strcFilialen.Count).Select(i => filter.strcFilialen[i]));
			Assert.Equal("000042", filter.strKundenNr);
			Assert.Contains("AuswahlKundenNr=000042", File.ReadAllText(Path.Combine(m_strDbf, "HISAUSWAHL.INI")));

			using (frmFilter frm = new frmFilter("01", (int)frmFilter.Modus.filter))
			{
				frm.Show();
				Assert.False(Bediener.Control<CheckBox>(frm, "chkStatusErledigt").Checked);
				// The open-status box was never touched and is expected to stay checked.
				Assert.True(Bediener.Control<CheckBox>(frm, "chkStatusOffen").Checked);
				Assert.True(Bediener.Control<RadioButton>(frm, "radVonZeitraum").Checked);
				Assert.Equal(new DateTime(2025, 1, 2), Bediener.Control<DateTimePicker>(frm, "dtpVonZeitraum").Value.Date);
				Assert.Equal(new DateTime(2025, 3, 4), Bediener.Control<DateTimePicker>(frm, "dtpBisZeitraum").Value.Date);
				Assert.True(Bediener.Control<RadioButton>(frm, "radFilialeAuswahl").Checked);
				Assert.Equal("003", Bediener.Control<TextBox>(frm, "txtFilialeAuswahl").Text.Trim());
				Assert.True(Bediener.Control<RadioButton>(frm, "radKundeAuswahl").Checked);
				Assert.Equal("000042", Bediener.Control<Label>(frm, "lblKundenNrTxt").Text);
				// The name is shown as NAME2, NAME1 from the KUNDEN record.
				Assert.Equal("Berger, Eva", Bediener.Control<Label>(frm, "lblKundenNameTxt").Text);
				frm.Close();
			}
		}

		[Fact]
		public void UnbekannterKundeWirdNichtUebernommen()
		{
			Daten();
			string strIni = Path.Combine(m_strDbf, "HISAUSWAHL.INI");
			// The INI is written before the form opens, so the form reads this stored customer
			// while loading.
			File.WriteAllText(strIni, "[Filter]\r\nAuswahlKunde=1\r\nAuswahlKundenNr=000099\r\n");
			using (frmFilter frm = new frmFilter("01", (int)frmFilter.Modus.filter))
			{
				frm.Show();
				Assert.Equal("", Bediener.Control<Label>(frm, "lblKundenNrTxt").Text);
				Assert.Equal("", Bediener.Control<Label>(frm, "lblKundenNameTxt").Text);

				// OK without a customer is refused with a message, and nothing is saved
				bool bMeldung = false;
				// Any form other than frm is the refusal message and is closed.
				Bediener.Bediene(f => f != frm, f => { bMeldung = true; f.Close(); });
				Bediener.Control<Button>(frm, "btnOK").PerformClick();
				Assert.True(bMeldung);
				Assert.NotEqual(DialogResult.OK, frm.DialogResult);
				frm.Close();
			}
			// Because OK was refused, the INI still names customer 000099.
			Assert.Contains("AuswahlKundenNr=000099", File.ReadAllText(strIni));
		}
	}
}
