using System;
using System.Drawing;
using System.Windows.Forms;

namespace HISForm.Tools
{
	/// <summary>
	/// Progress window of the long jobs: title, info and message text, the bar with a detail line
	/// under it and a cancel button. The job steps the bar with stepIt, which also lets the window
	/// take the user's clicks, and polls Cancelled. NoEscape takes the cancel away (button, Escape
	/// key); with NachfrageAbbrechen a cancel is asked back first.
	/// </summary>
	public class AI_WaitForm : Form
	{
		public ProgressBar m_ProgressBar;
		public Label m_LbText;
		private Label m_LbTitel;
		private Label m_LbInfo;
		private Label m_LbMeld;
		private Button m_BtnAbbruch;
		private bool m_bNoEscape;
		private bool m_bCancelled;
		private int m_iWaitAnzahl;
		private int m_iWaitStep;
		private int m_iWaitZaehler;

		public AI_WaitForm()
		{
			InitializeComponent();
		}

		/// <summary>
		/// strText is the message over the bar, which runs from 0 to iMax by iStep.
		/// </summary>
		public AI_WaitForm(string strText, int iMax, int iStep) : this()
		{
			MeldText = strText;
			setRange(0, iMax, iStep);
		}

		public AI_WaitForm(Form frmParent, bool bNoEscape, bool bNachfrageAbbrechen) : this()
		{
			Owner = frmParent;
			NoEscape = bNoEscape;
			NachfrageAbbrechen = bNachfrageAbbrechen;
		}

		public AI_WaitForm(Form frmParent, string strText, int iMax, int iStep) : this(strText, iMax, iStep)
		{
			Owner = frmParent;
		}

		public AI_WaitForm(Form frmParent, string strText, int iMax, bool bNoEscape, bool bNachfrageAbbrechen) : this(frmParent, bNoEscape, bNachfrageAbbrechen)
		{
			MeldText = strText;
			setRange(0, iMax, 1);
		}

		private void InitializeComponent()
		{
			m_LbTitel = new Label();
			m_LbInfo = new Label();
			m_LbMeld = new Label();
			m_ProgressBar = new ProgressBar();
			m_LbText = new Label();
			m_BtnAbbruch = new Button();
			SuspendLayout();
			m_LbTitel.Font = new Font(Font.FontFamily, 10F, FontStyle.Bold);
			m_LbTitel.SetBounds(12, 10, 396, 22);
			m_LbInfo.SetBounds(12, 34, 396, 32);
			m_LbMeld.SetBounds(12, 70, 396, 20);
			m_ProgressBar.SetBounds(12, 94, 396, 22);
			m_LbText.SetBounds(12, 120, 396, 20);
			m_BtnAbbruch.SetBounds(318, 146, 90, 26);
			m_BtnAbbruch.Text = "Abbrechen";
			m_BtnAbbruch.Click += (s, e) => abbrechen();
			ClientSize = new Size(420, 182);
			Controls.AddRange(new Control[] { m_LbTitel, m_LbInfo, m_LbMeld, m_ProgressBar, m_LbText, m_BtnAbbruch });
			FormBorderStyle = FormBorderStyle.FixedDialog;
			ControlBox = false;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			ResumeLayout(false);
		}

		public string TitelText
		{
			get { return m_LbTitel.Text; }
			set { m_LbTitel.Text = value; m_LbTitel.Refresh(); }
		}

		public string InfoText
		{
			get { return m_LbInfo.Text; }
			set { m_LbInfo.Text = value; m_LbInfo.Refresh(); }
		}

		public string MeldText
		{
			get { return m_LbMeld.Text; }
			set { m_LbMeld.Text = value; m_LbMeld.Refresh(); }
		}

		public bool NoEscape
		{
			get { return m_bNoEscape; }
			set { m_bNoEscape = value; m_BtnAbbruch.Visible = !value; }
		}

		public bool NachfrageAbbrechen { get; set; }

		public bool Cancelled
		{
			get { return m_bCancelled; }
		}

		public bool StatusControlBox
		{
			get { return ControlBox; }
			set { ControlBox = value; }
		}

		public int Value
		{
			get { return m_ProgressBar.Value; }
			set { m_ProgressBar.Value = value; }
		}

		public int Minimum
		{
			get { return m_ProgressBar.Minimum; }
			set { m_ProgressBar.Minimum = value; }
		}

		public int Maximum
		{
			get { return m_ProgressBar.Maximum; }
			set { m_ProgressBar.Maximum = value; }
		}

		public int Step
		{
			get { return m_ProgressBar.Step; }
			set { m_ProgressBar.Step = value; }
		}

		public void setRange(int iMin, int iMax, int iStep)
		{
			m_ProgressBar.Minimum = 0;
			m_ProgressBar.Maximum = iMax;
			m_ProgressBar.Minimum = iMin;
			m_ProgressBar.Value = iMin;
			m_ProgressBar.Step = iStep;
		}

		public void reset()
		{
			m_ProgressBar.Value = m_ProgressBar.Minimum;
		}

		public void stepIt()
		{
			m_ProgressBar.PerformStep();
			Application.DoEvents();
		}

		/// <summary>
		/// For jobs over many records: stepItOnWaitStep counts them and only every iWaitStep-th
		/// call (and the last of iAnzahl) moves the bar to the share done and lets the window
		/// take clicks.
		/// </summary>
		public void setWaitStep(int iAnzahl, int iWaitStep)
		{
			m_iWaitAnzahl = iAnzahl;
			m_iWaitStep = iWaitStep;
			m_iWaitZaehler = 0;
		}

		public void stepItOnWaitStep()
		{
			m_iWaitZaehler++;
			if (m_iWaitStep > 1 && m_iWaitZaehler % m_iWaitStep != 0 && m_iWaitZaehler < m_iWaitAnzahl)
				return;
			int iAnteil = m_iWaitAnzahl > 0 ? Math.Min(m_iWaitZaehler, m_iWaitAnzahl) : 0;
			Value = Minimum + (int)((long)(Maximum - Minimum) * iAnteil / Math.Max(m_iWaitAnzahl, 1));
			Application.DoEvents();
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			if (keyData == Keys.Escape)
			{
				abbrechen();
				return true;
			}
			return base.ProcessCmdKey(ref msg, keyData);
		}

		private void abbrechen()
		{
			if (m_bNoEscape || m_bCancelled)
				return;
			if (NachfrageAbbrechen && MessageBox.Show(this, "Vorgang abbrechen?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
				return;
			m_bCancelled = true;
			m_BtnAbbruch.Enabled = false;
		}
	}
}
