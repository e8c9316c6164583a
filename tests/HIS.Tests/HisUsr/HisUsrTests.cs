/*
 * Checks user loading, client loading and the system-password prompt against a user table in a
 * folder of its own. The constructor builds that folder before each test, and Dispose switches the
 * working directory back and removes the folder. The password theory answers the modal prompt from
 * a timer on the UI thread, because SysPass_4 blocks until the prompt is closed.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using HisUsr;
using TaldeVik;
using Xunit;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.HisUsr
{
	/// <summary>
	/// Each test builds a data folder in temp (netz.mem pointing at it, the user table BENUTZER
	/// and the extra clients BENUMAND) and makes it the working directory, where DBCode reads
	/// netz.mem. The password test runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class HisUsrTests : IDisposable
	{
		private readonly string m_strAlt = Environment.CurrentDirectory;
		private readonly string m_strOrdner;

		public HisUsrTests()
		{
			// The folder path ends in a slash, so d + "netz.mem" joins without a separator, and
			// GetPfad is expected to return it with that slash.
			string d = m_strOrdner = Path.Combine(Path.GetTempPath(), "hisusr-" + Guid.NewGuid().ToString("N")) + "/";
			Directory.CreateDirectory(d);
			SchreibeNetzMem(d + "netz.mem", d);
			Environment.CurrentDirectory = d;
			// BENUTZNR is a 4-character string here, and Init(7) still finds the record stored as
			// "0007".
			Tabelle(d + "BENUTZER", new[] { F("BENUTZNR", 'C', 4), F("NAME", 'C', 30), F("PERSNR", 'C', 4), F("PASSWORT", 'C', 10), F("MANDANT", 'C', 3), F("FILIALEN", 'C', 40) },
				t => { t.Put("BENUTZNR", "0007"); t.Put("NAME", "Anna Berg"); t.Put("PERSNR", "0012"); t.Put("PASSWORT", "ROSE"); t.Put("MANDANT", "001"); t.Put("FILIALEN", "001,003"); },
				t => { t.Put("BENUTZNR", "0000"); t.Put("NAME", "SYSPASS_4"); t.Put("PASSWORT", "FALKE"); });
			// The row for user 0008 must not show up for user 7: getZusatzMandanten yields only
			// "002".
			Tabelle(d + "BENUMAND", new[] { F("BENUTZER", 'C', 4), F("MANDANT", 'C', 3) },
				t => { t.Put("BENUTZER", "0007"); t.Put("MANDANT", "002"); },
				t => { t.Put("BENUTZER", "0008"); t.Put("MANDANT", "004"); });
		}

		public void Dispose()
		{
			// Changes the working directory back first, so the folder being deleted is no longer
			// the current one.
			Environment.CurrentDirectory = m_strAlt;
			Directory.Delete(m_strOrdner, true);
		}

		[Fact]
		public void LaedtBenutzerUndMandantAusDerBenutzertabelle()
		{
			USR_User user = new USR_User();
			Assert.True(user.Init(7));
			Assert.Equal("Anna Berg", user.GetName());
			Assert.Equal(new[] { "001", "003" }, user.getFilialen());
			Assert.Equal(new[] { "002" }, user.getZusatzMandanten());
			Assert.Equal(m_strOrdner, user.GetPfad());

			USR_HisMandant mandant = USR_HisMandant.Exemplar();
			Assert.True(mandant.Init(7));
			Assert.True(mandant.Init());
			Assert.True(mandant.isValid());
			Assert.Equal(7, ((USR_User)mandant).GetId());
			Assert.Equal("001", mandant.getMandant());
		}

		[Fact]
		public void UnbekannterBenutzerWirdNichtAngemeldet()
		{
			USR_HisMandant mandant = USR_HisMandant.Exemplar();
			Assert.False(mandant.Init(99));
			Assert.False(mandant.isValid());
			Assert.False(mandant.Init());
		}

		[Theory]
		[InlineData("FALKE", true)]
		[InlineData("ROSE", false)]
		public void SystempasswortWirdGegenDieBenutzertabelleGeprueft(string strEingabe, bool bErwartet)
		{
			// Types into the open prompt and presses OK, as a user would.
			Timer timer = new Timer { Interval = 100 };
			// Polls every 100 ms. The tick runs inside the prompt's own message loop while
			// SysPass_4 is still waiting for input.
			timer.Tick += (s, e) =>
			{
				Form f = Application.OpenForms.OfType<HisPasswordForm>().FirstOrDefault();
				if (f == null)
					return;
				timer.Stop();
				f.Controls.OfType<TextBox>().Single().Text = strEingabe;
				((Button)f.AcceptButton).PerformClick();
			};
			timer.Start();
			// "ROSE" is user 7's own password, not the SYSPASS_4 one, so it must be rejected.
			Assert.Equal(bErwartet, HisPasswordForm.SysPass_4());
			timer.Dispose();
		}
	}
}
