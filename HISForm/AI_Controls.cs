using System.Windows.Forms;

namespace HISForm
{
	/// <summary>
	/// The program's own controls. An AI_Form translates their "text|p,d,t" designer texts on load
	/// (see AI_Form); otherwise they are the WinForms controls.
	/// </summary>
	public class AI_Label : Label
	{
	}

	public class AI_CheckBox : CheckBox
	{
	}

	public class AI_RadioButton : RadioButton
	{
	}

	/// <summary>
	/// Its menu items are translated by the AI_Form that shows it.
	/// </summary>
	public class AI_MainMenu : MainMenu
	{
	}

	/// <summary>
	/// A button with an Infragistics appearance: its colours and text alignment are taken over
	/// when the button is created, because the designer fills the appearance after assigning it.
	/// </summary>
	public class AI_Button : Button
	{
		public Infragistics.Win.Appearance Appearance { get; set; }

		protected override void OnCreateControl()
		{
			if (Appearance != null)
			{
				if (!Appearance.BackColor.IsEmpty)
					BackColor = Appearance.BackColor;
				if (!Appearance.ForeColor.IsEmpty)
					ForeColor = Appearance.ForeColor;
				if (Appearance.TextHAlign != Infragistics.Win.HAlign.Default || Appearance.TextVAlign != Infragistics.Win.VAlign.Default)
				{
					int h = Appearance.TextHAlign == Infragistics.Win.HAlign.Center ? 1 : Appearance.TextHAlign == Infragistics.Win.HAlign.Right ? 2 : 0;
					int v = Appearance.TextVAlign == Infragistics.Win.VAlign.Top ? 0 : 1;
					TextAlign = (System.Drawing.ContentAlignment)(1 << (v * 4 + h));
				}
			}
			base.OnCreateControl();
		}
	}
}
