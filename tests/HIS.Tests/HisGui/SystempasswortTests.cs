/*
 * A single test stores system password 4 through Benutzer and writes a mobile-app INI with one
 * licence bound to device TABLET-7. It then presses the release button twice, first with a wrong
 * password and then with the right one. Before each click Passwort arms a timer that answers the
 * prompt from inside its modal loop.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::HisGui.MobileApp;
using HisUsr;
using Xunit;

namespace HIS.Tests.HisGui
{
	/// <summary>
	/// Releasing a mobile app's device is gated by system password 4; a wrong password keeps
	/// the device bound, the right one releases it. Runs under Xvfb.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class SystempasswortTests : HisGuiOrdner
	{
		private static void Passwort(string strPasswort)
		{
			Bediener.Bediene(f => f is HisPasswordForm, f =>
			{
				f.Controls.OfType<TextBox>().Single().Text = strPasswort;
				f.Controls.OfType<Button>().Single(b => b.Text == "OK").PerformClick();
			});
		}

		[Fact]
		public void FalschesSystempasswortGibtDasGeraetNichtFrei()
		{
			Benutzer("geheim4");
			string strIni = Path.Combine(m_strDbf, "HISPellenoRetailMobile.ini");
			File.WriteAllText(strIni, "[MobileApp_Lizenz]\r\nAnzahl=1\r\n[MobileApp_Einstellungen_1]\r\nDevice=TABLET-7\r\n");
			Directory.CreateDirectory(Path.Combine(m_strDbf, "Debug"));
			using (frmMobileApp_Einstellungen frm = new frmMobileApp_Einstellungen())
			{
				frm.Show();
				Button btnFreigabe = Bediener.Control<Button>(frm, "btnLizenzFreigabe_AppId");

				// The handler must be armed before the click, because PerformClick does not return
				// until the password prompt is closed.
				Passwort("geheim2");
				btnFreigabe.PerformClick();
				Assert.Contains("Device=TABLET-7", File.ReadAllText(strIni));

				Passwort("geheim4");
				btnFreigabe.PerformClick();
				// After the right password the device name is gone from the INI file.
				Assert.DoesNotContain("TABLET-7", File.ReadAllText(strIni));
				frm.Close();
			}
		}
	}
}
