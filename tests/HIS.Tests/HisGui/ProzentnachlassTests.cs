/*
 * Opens the percentage-discount screen for client 01 twice. The first time it sets 15 and cancels,
 * and the INI must already hold that value. The second time a new form must show 15 on opening.
 */
using System;
using System.IO;
using global::HisGui.Prozentnachlass;
using Infragistics.Win.UltraWinEditors;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// The percentage-discount screen keeps its entries in HISGUT.INI of the user folder and
	/// shows them again when it is opened next. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class ProzentnachlassTests : HisGuiOrdner
	{
		private static UltraNumericEditor Prozent(frmProzentnachlassErstellen frm) => Bediener.Control<UltraNumericEditor>(frm, "uneProz");

		[Fact]
		public void ProzentsatzWirdInHisgutIniGespeichertUndWiederGelesen()
		{
			// Registers the two PROZGUTK keys the screen's table needs before the user and the
			// table are created.
			Dictio("PROZGUTK", "PROZGUTK", "MANDANT+REF_NR+POS", "PROZGUTK", "PROZGUID", "MANDANT+ID_AKTION");
			Benutzer();
			Tabelle(m_strDbf + "PROZGUTK", new[] { F("MANDANT", 'C', 2), F("REF_NR", 'C', 10), F("POS", 'C', 3), F("ID_AKTION", 'C', 10), F("PROZENT", 'N', 6, 2) });

			using (frmProzentnachlassErstellen frm = new frmProzentnachlassErstellen("01"))
			{
				frm.Show();
				Prozent(frm).Value = 15.0;
				// Pressing cancel, not a save, is enough to write the value to HISGUT.INI.
				Bediener.Control<System.Windows.Forms.Button>(frm, "btnAbbrechen").PerformClick();
			}
			Assert.Contains("Prozentwert=15", File.ReadAllText(Path.Combine(m_strDbf, "HISGUT.INI")));

			using (frmProzentnachlassErstellen frm = new frmProzentnachlassErstellen("01"))
			{
				frm.Show();
				Assert.Equal(15.0, Convert.ToDouble(Prozent(frm).Value));
				frm.Close();
			}
		}
	}
}
