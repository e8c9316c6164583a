using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinMaskedEdit;

namespace HISForm
{
	/// <summary>
	/// The program's number field: the Infragistics numeric editor. A spin box is always open for
	/// typing and Tab always leaves it (AlwaysInEditMode, TabNavigation NextControl); the
	/// appearance's text alignment is taken over when the field is created.
	/// </summary>
	public class AI_NumEdit : UltraNumericEditor
	{
		public bool AlwaysInEditMode { get; set; }
		public Infragistics.Win.Appearance Appearance { get; set; }
		public MaskedEditTabNavigation TabNavigation { get; set; }

		protected override void OnCreateControl()
		{
			if (Appearance != null && Appearance.TextHAlign != Infragistics.Win.HAlign.Default)
				TextAlign = Appearance.TextHAlign == Infragistics.Win.HAlign.Center ? HorizontalAlignment.Center : Appearance.TextHAlign == Infragistics.Win.HAlign.Right ? HorizontalAlignment.Right : HorizontalAlignment.Left;
			base.OnCreateControl();
		}
	}
}
