using System.IO;
using System.Reflection;
using System.Windows.Forms;
using global::HisGui.Gutschein;
using Infragistics.Win.UltraWinEditors;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The program start HIS (HIS/Program.cs), run in this process as `HIS /USER=n screen` runs:
	/// the user it logs on and the voucher customer filter it opens. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class HisStartTests : HisGuiOrdner
	{
		private static int Start(params string[] args) =>
			(int)Assembly.Load("HIS").GetType("HIS.Program").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args });

		[Fact]
		public void BenutzerOhneNummerWirdAbgewiesen()
		{
			Benutzer();
			// user 0 is the record of system password 4: a user number that is no number logs no one on
			Assert.Equal(-3, Start("/USER=abc", "Keiner"));
			Assert.Equal(-2, Start("/USER=1", "Keiner"));
		}

		[Fact]
		public void KundenfilterWirdInHisgutIniGespeichertUndWiederGelesen()
		{
			Benutzer();
			Tabelle(m_strDbf + "KUNDEN", new[] { F("MANDANT", 'C', 2), F("NUMMER", 'C', 6), F("NAME1", 'C', 30) });
			Bediener.Bediene(f => f is frmKundenfilter, f =>
			{
				Bediener.Control<CheckBox>(f, "chkKundenNr").Checked = true;
				Bediener.Control<UltraNumericEditor>(f, "uneKundenNrVon").Value = 100;
				Bediener.Control<UltraNumericEditor>(f, "uneKundenNrBis").Value = 250;
				Bediener.Control<Button>(f, "btnOK").PerformClick();
			});
			Assert.Equal(0, Start("/USER=1", "Kundenfilter"));
			Assert.Contains("KundenNrVon=100", File.ReadAllText(m_strDbf + "HISGUT.INI"));

			bool bKundenNr = false;
			object von = null, bis = null;
			Bediener.Bediene(f => f is frmKundenfilter, f =>
			{
				bKundenNr = Bediener.Control<CheckBox>(f, "chkKundenNr").Checked;
				von = Bediener.Control<UltraNumericEditor>(f, "uneKundenNrVon").Value;
				bis = Bediener.Control<UltraNumericEditor>(f, "uneKundenNrBis").Value;
				Bediener.Control<Button>(f, "btnAbbruch").PerformClick();
			});
			Assert.Equal(0, Start("/USER=1", "Kundenfilter"));
			Assert.True(bKundenNr);
			Assert.Equal(100, System.Convert.ToInt32(von));
			Assert.Equal(250, System.Convert.ToInt32(bis));
		}
	}
}
