using System;
using System.Drawing;
using System.Windows.Forms;
using TaldeVik;

namespace HisUsr
{
	/// <summary>
	/// Prompt for a system password. System password N lives in the user table BENUTZER, in the
	/// record named SYSPASS_N (user number 0, so no user list offers it); the typed password must
	/// equal its PASSWORT. OK closes the
	/// prompt in either case; there is no password without that record.
	/// </summary>
	public class HisPasswordForm : Form
	{
		private readonly int m_iStufe;
		private TextBox m_TbPasswort;
		private bool m_bRichtig;

		private HisPasswordForm(int iStufe)
		{
			m_iStufe = iStufe;
			Label lbl = new Label { Text = "Systempasswort " + iStufe + ":", AutoSize = true, Location = new Point(12, 16) };
			m_TbPasswort = new TextBox { UseSystemPasswordChar = true, Bounds = new Rectangle(12, 38, 256, 20) };
			Button btnOK = new Button { Text = "OK", Bounds = new Rectangle(112, 70, 75, 24) };
			Button btnAbbruch = new Button { Text = "Abbrechen", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(193, 70, 75, 24) };
			btnOK.Click += (s, e) =>
			{
				m_bRichtig = pruefe(m_iStufe, m_TbPasswort.Text);
				DialogResult = DialogResult.OK;
			};
			Controls.AddRange(new Control[] { lbl, m_TbPasswort, btnOK, btnAbbruch });
			AcceptButton = btnOK;
			CancelButton = btnAbbruch;
			ClientSize = new Size(280, 106);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			Text = "HIS";
		}

		public static bool SysPass_2()
		{
			return frage(2);
		}

		public static bool SysPass_4()
		{
			return frage(4);
		}

		private static bool frage(int iStufe)
		{
			using (HisPasswordForm f = new HisPasswordForm(iStufe))
				return f.ShowDialog() == DialogResult.OK && f.m_bRichtig;
		}

		private static bool pruefe(int iStufe, string strPasswort)
		{
			using (DBDatei dbBenutzer = new DBDatei("BENUTZER"))
			{
				if (!dbBenutzer.isValid() || dbBenutzer.select() != DBCode.__r4success)
					return false;
				for (dbBenutzer.HISTop(); !dbBenutzer.eof(); dbBenutzer.HISSkip())
					if (dbBenutzer.GetTrim("NAME") == "SYSPASS_" + iStufe)
						return dbBenutzer.GetTrim("PASSWORT") != "" && dbBenutzer.GetTrim("PASSWORT") == strPasswort;
			}
			return false;
		}
	}
}
