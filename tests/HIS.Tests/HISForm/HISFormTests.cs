/*
 * Checks two HISForm windows under a live message loop. AI_Form is expected to replace texts of
 * the form "text|program,dialog,text number" with entries from the HISTEXT table when it is shown.
 * AI_WaitForm is expected to step its progress to Maximum, and its one button cancels it only when
 * NoEscape is off. The translation test changes the process working directory and restores it in
 * finally. Sharing the "Arbeitsverzeichnis" collection keeps xUnit from running it in parallel
 * with other tests that depend on that directory.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using HISForm;
using HISForm.Tools;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HISForm
{
	/// <summary>
	/// Runs under Xvfb. The translation test builds a data folder in temp (netz.mem pointing at
	/// it, the text table HISTEXT) and makes it the working directory, where DBCode reads netz.mem.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class HISFormTests
	{
		[Theory]
		[InlineData(false)]
		[InlineData(true)]
		public void FormUebersetztDesignerTexteAusDerTexttabelle(bool bAlleControls)
		{
			string strAlt = Environment.CurrentDirectory;
			// The folder name is unique for each run. It ends in a slash because file paths below
			// are built by plain concatenation.
			string d = Path.Combine(Path.GetTempPath(), "hisform-" + Guid.NewGuid().ToString("N")) + "/";
			try
			{
				Directory.CreateDirectory(d);
				SchreibeNetzMem(d + "netz.mem", d);
				// This runs after netz.mem exists and before any form is built, so the form's text
				// lookup finds the data folder.
				Environment.CurrentDirectory = d;
				// Two keys resolve: (32,1,10035) gives "Weiter" and (117,7,58) gives "Datei".
				Tabelle(d + "HISTEXT", new[] { F("PROGNR", 'N', 6), F("DLGNR", 'N', 4), F("TXTNR", 'N', 6), F("TEXT", 'C', 254) },
					t => { t.Put("PROGNR", 32); t.Put("DLGNR", 1); t.Put("TXTNR", 10035); t.Put("TEXT", "Weiter"); },
					t => { t.Put("PROGNR", 117); t.Put("DLGNR", 7); t.Put("TXTNR", 58); t.Put("TEXT", "Datei"); });
				using (AI_Form f = new AI_Form())
				{
					AI_Button btnOK = new AI_Button { Text = "OK|32,1,10035" };
					// No HISTEXT row has text number 100036, so the label is expected to keep its
					// part before the bar, "Abbrechen". Placing it inside a GroupBox checks that
					// nested controls are reached.
					AI_Label lbl = new AI_Label { Text = "Abbrechen|32,1,100036" };
					// This is a plain WinForms Label with a double bar and spaces after the
					// commas. It is expected to become "Weiter" only when AITranslateAllControls
					// is set, and otherwise to keep its raw text.
					Label lblFremd = new Label { Text = "OK||32, 1, 10035" };
					GroupBox grp = new GroupBox();
					grp.Controls.Add(lbl);
					f.Controls.AddRange(new Control[] { btnOK, grp, lblFremd });
					f.Menu = new AI_MainMenu();
					f.Menu.MenuItems.Add("Datei|117, 7, 58");
					f.AITranslateAllControls = bAlleControls;
					// Translation is expected to have happened by the time Show returns, because
					// the asserts follow directly.
					f.Show();
					Assert.Equal("Weiter", btnOK.Text);
					Assert.Equal("Abbrechen", lbl.Text);
					Assert.Equal("Datei", f.Menu.MenuItems[0].Text);
					Assert.Equal(bAlleControls ? "Weiter" : "OK||32, 1, 10035", lblFremd.Text);
					f.Close();
				}
			}
			finally
			{
				// The old directory is restored before the delete, so the process no longer works
				// inside the folder it removes.
				Environment.CurrentDirectory = strAlt;
				Directory.Delete(d, true);
			}
		}

		[Theory]
		[InlineData(false)]
		[InlineData(true)]
		public void WaitFormStepptBisZumEndeUndMeldetAbbruch(bool bNoEscape)
		{
			// Stepping three times is expected to bring Value up to Maximum.
			using (AI_WaitForm wait = new AI_WaitForm("Lese Artikel", 3, 1))
			{
				wait.NoEscape = bNoEscape;
				wait.Show();
				for (int i = 0; i < 3; i++)
					wait.stepIt();
				Assert.Equal(wait.Maximum, wait.Value);
				Assert.False(wait.Cancelled);
				// The form's only Button is clicked. Cancelled is expected to turn true only when
				// NoEscape is false.
				wait.Controls.OfType<Button>().Single().PerformClick();
				Assert.Equal(!bNoEscape, wait.Cancelled);
				wait.Close();
			}
		}
	}
}
