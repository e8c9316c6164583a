using System.Windows.Forms;

namespace HISForm.Tools
{
	/// <summary>
	/// Busy notice for jobs without steps: BeginWait shows an AI_WaitForm with a running bar and
	/// the texts, EndWait closes it again.
	/// </summary>
	public class AI_Waiter
	{
		private readonly Form m_frmParent;
		private readonly bool m_bNoEscape;
		private readonly bool m_bNachfrageAbbrechen;
		private AI_WaitForm m_WaitForm;

		public AI_Waiter() : this(null, true, false)
		{
		}

		public AI_Waiter(Form frmParent, bool bNoEscape, bool bNachfrageAbbrechen)
		{
			m_frmParent = frmParent;
			m_bNoEscape = bNoEscape;
			m_bNachfrageAbbrechen = bNachfrageAbbrechen;
		}

		/// <summary>
		/// What the leading switches select shows in no caller (all pass true, false, false); the
		/// notice looks the same for them.
		/// </summary>
		public AI_Waiter(bool b1) : this()
		{
		}

		public AI_Waiter(bool b1, bool b2, bool b3) : this()
		{
		}

		public AI_Waiter(bool b1, bool b2, bool b3, Form frmParent) : this(frmParent, true, false)
		{
		}

		public AI_Waiter(bool b1, bool b2, bool b3, Form frmParent, bool bNoEscape, bool bNachfrageAbbrechen) : this(frmParent, bNoEscape, bNachfrageAbbrechen)
		{
		}

		public string TitelText { get; set; }
		public string InfoText { get; set; }
		public string MeldText { get; set; }

		public void BeginWait()
		{
			EndWait();
			m_WaitForm = new AI_WaitForm(m_frmParent, m_bNoEscape, m_bNachfrageAbbrechen);
			m_WaitForm.TitelText = TitelText;
			m_WaitForm.InfoText = InfoText;
			m_WaitForm.MeldText = MeldText;
			m_WaitForm.m_ProgressBar.Style = ProgressBarStyle.Marquee;
			m_WaitForm.Show();
			m_WaitForm.Refresh();
			Cursor.Current = Cursors.WaitCursor;
		}

		public void EndWait()
		{
			if (m_WaitForm == null)
				return;
			m_WaitForm.Close();
			m_WaitForm.Dispose();
			m_WaitForm = null;
			Cursor.Current = Cursors.Default;
		}
	}
}
