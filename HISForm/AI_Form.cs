using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TaldeVik;

namespace HISForm
{
	/// <summary>
	/// Base form of the program's windows. Designer texts come as "OK|32,1,10035": the numbers
	/// after the last '|' name a text (program, dialog, text) of DBCode.DBGetText, the part before
	/// the first '|' is shown where the text table has none. On load the form translates its own
	/// caption, its menu and the texts of its AI_ controls; with AITranslateAllControls all other
	/// controls as well.
	/// </summary>
	public class AI_Form : Form
	{
		[DefaultValue(false)]
		public bool AITranslateAllControls { get; set; }

		public IButtonControl AcceptButtonAI
		{
			get { return AcceptButton; }
			set { AcceptButton = value; }
		}

		/// <summary>
		/// Runs before the Load handlers, so that texts a handler sets itself stay.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			Text = translateText(Text);
			if (Menu != null)
				translateMenu(Menu.MenuItems);
			if (AITranslateAllControls)
				translateConrols(Controls);
			else
				translateAIControls(Controls);
			base.OnLoad(e);
		}

		/// <summary>
		/// Translates the texts of all controls of the collection and of their children, tool
		/// strip items included.
		/// </summary>
		public void translateConrols(Control.ControlCollection controls)
		{
			foreach (Control c in controls)
			{
				c.Text = translateText(c.Text);
				if (c is ToolStrip)
					translateItems(((ToolStrip)c).Items);
				translateConrols(c.Controls);
			}
		}

		private void translateAIControls(Control.ControlCollection controls)
		{
			foreach (Control c in controls)
			{
				if (c is AI_Button || c is AI_Label || c is AI_CheckBox || c is AI_RadioButton)
					c.Text = translateText(c.Text);
				translateAIControls(c.Controls);
			}
		}

		private static void translateItems(ToolStripItemCollection items)
		{
			foreach (ToolStripItem i in items)
			{
				i.Text = translateText(i.Text);
				if (i is ToolStripDropDownItem)
					translateItems(((ToolStripDropDownItem)i).DropDownItems);
			}
		}

		private static void translateMenu(Menu.MenuItemCollection items)
		{
			foreach (MenuItem i in items)
			{
				i.Text = translateText(i.Text);
				translateMenu(i.MenuItems);
			}
		}

		/// <summary>
		/// "Abbrechen|32,1,100036" gives text 100036 of dialog 1 of program 32, or "Abbrechen"
		/// where the table has none; a text without a text number stays as it is.
		/// </summary>
		private static string translateText(string strText)
		{
			int iPos = strText == null ? -1 : strText.IndexOf('|');
			if (iPos < 0)
				return strText;
			string[] vstrNr = strText.Substring(strText.LastIndexOf('|') + 1).Split(',');
			int iProg, iDlg, iTxt;
			if (vstrNr.Length != 3 || !int.TryParse(vstrNr[0].Trim(), out iProg) || !int.TryParse(vstrNr[1].Trim(), out iDlg) || !int.TryParse(vstrNr[2].Trim(), out iTxt))
				return strText;
			string strUebersetzt = DBCode.DBGetText(iProg, iDlg, iTxt);
			return string.IsNullOrEmpty(strUebersetzt) ? strText.Substring(0, iPos) : strUebersetzt;
		}

		/// <summary>
		/// Scales the font of the control by dFaktor, with bRekursiv those of its children too.
		/// The children go first, so that a child that takes its parent's font is scaled once.
		/// </summary>
		public void resizeFonts(Control control, double dFaktor, bool bRekursiv)
		{
			if (bRekursiv)
				foreach (Control c in control.Controls)
					resizeFonts(c, dFaktor, true);
			Font f = control.Font;
			control.Font = new Font(f.FontFamily, (float)(f.SizeInPoints * dFaktor), f.Style, GraphicsUnit.Point);
		}
	}
}
