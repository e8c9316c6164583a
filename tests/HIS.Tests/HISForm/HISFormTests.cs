using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using HISForm;
using HISForm.Tools;
using TaldeVik;
using Xunit;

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
			string d = Path.Combine(Path.GetTempPath(), "hisform-" + Guid.NewGuid().ToString("N")) + "/";
			try
			{
				Directory.CreateDirectory(d);
				SchreibeNetzMem(d + "netz.mem", d);
				Environment.CurrentDirectory = d;
				using (DBDatei t = new DBDatei())
				{
					Assert.Equal(0, t.HISCreate(d + "HISTEXT", new[] { new FIELD4INFONet("PROGNR", 'N', 6, 0, 0), new FIELD4INFONet("DLGNR", 'N', 4, 0, 0), new FIELD4INFONet("TXTNR", 'N', 6, 0, 0), new FIELD4INFONet("TEXT", 'C', 254, 0, 0) }, false));
					t.appendBlank();
					t.Put("PROGNR", 32); t.Put("DLGNR", 1); t.Put("TXTNR", 10035); t.Put("TEXT", "Weiter");
					t.appendBlank();
					t.Put("PROGNR", 117); t.Put("DLGNR", 7); t.Put("TXTNR", 58); t.Put("TEXT", "Datei");
					t.close();
				}
				using (AI_Form f = new AI_Form())
				{
					AI_Button btnOK = new AI_Button { Text = "OK|32,1,10035" };
					AI_Label lbl = new AI_Label { Text = "Abbrechen|32,1,100036" };
					Label lblFremd = new Label { Text = "OK||32, 1, 10035" };
					GroupBox grp = new GroupBox();
					grp.Controls.Add(lbl);
					f.Controls.AddRange(new Control[] { btnOK, grp, lblFremd });
					f.Menu = new AI_MainMenu();
					f.Menu.MenuItems.Add("Datei|117, 7, 58");
					f.AITranslateAllControls = bAlleControls;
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
				Environment.CurrentDirectory = strAlt;
				Directory.Delete(d, true);
			}
		}

		[Theory]
		[InlineData(false)]
		[InlineData(true)]
		public void WaitFormStepptBisZumEndeUndMeldetAbbruch(bool bNoEscape)
		{
			using (AI_WaitForm wait = new AI_WaitForm("Lese Artikel", 3, 1))
			{
				wait.NoEscape = bNoEscape;
				wait.Show();
				for (int i = 0; i < 3; i++)
					wait.stepIt();
				Assert.Equal(wait.Maximum, wait.Value);
				Assert.False(wait.Cancelled);
				wait.Controls.OfType<Button>().Single().PerformClick();
				Assert.Equal(!bNoEscape, wait.Cancelled);
				wait.Close();
			}
		}

		/// <summary>
		/// Clipper .MEM whose folder variables all point at the data folder.
		/// </summary>
		private static void SchreibeNetzMem(string strDatei, string strOrdner)
		{
			using (MemoryStream b = new MemoryStream())
			{
				foreach (string strVar in new[] { "N_DBF", "N_USER", "N_SCHUH", "N_ARBPLATZ", "N_BILDER", "N_MEMO" })
				{
					byte[] h = new byte[32];
					Encoding.ASCII.GetBytes(strVar).CopyTo(h, 0);
					h[11] = (byte)('C' | 0x80);
					h[16] = (byte)(strOrdner.Length + 1);
					b.Write(h, 0, 32);
					byte[] w = Encoding.ASCII.GetBytes(strOrdner + "\0");
					b.Write(w, 0, w.Length);
				}
				b.WriteByte(0x1A);
				File.WriteAllBytes(strDatei, b.ToArray());
			}
		}
	}
}
