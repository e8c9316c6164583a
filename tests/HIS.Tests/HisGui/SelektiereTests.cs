using System.Linq;
using System.Windows.Forms;
using global::HisGui;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The pick list over MiroRo's branches returns the key of the row chosen. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class SelektiereTests : HisGuiOrdner
	{
		[Fact]
		public void FilialauswahlGibtDieNummerDerGewaehltenFiliale()
		{
			Tabelle(m_strDbf + "FILIALEN", new[] { F("NUMMER", 'C', 3), F("KURZ", 'C', 10), F("NAME1", 'C', 30) },
				t => { t.Put("NUMMER", "001"); t.Put("NAME1", "Zentrale"); },
				t => { t.Put("NUMMER", "003"); t.Put("NAME1", "Filiale Sued"); },
				t => { t.Put("NUMMER", "002"); t.Put("NAME1", "Filiale Nord"); });
			int iZeilen = -1;
			bool bOffenOhneWahl = false;
			Bediener.Bediene(f => f.Name == "AI_SelektiereDlg", f =>
			{
				DataGridView dgv = Bediener.Control<DataGridView>(f, "dgvAuswahl");
				Button btnOK = Bediener.Control<Button>(f, "btnOK");
				iZeilen = dgv.Rows.Count;
				// no branch chosen and no empty choice allowed: OK keeps the list open
				btnOK.PerformClick();
				bOffenOhneWahl = f.Visible && f.DialogResult == DialogResult.None;
				dgv.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "003").Selected = true;
				btnOK.PerformClick();
			});

			string strFiliale;
			Assert.True(AI_Selektiere.SelektiereFiliale(out strFiliale, false));

			Assert.Equal(3, iZeilen);
			Assert.True(bOffenOhneWahl);
			Assert.Equal("003", strFiliale);
		}
	}
}
