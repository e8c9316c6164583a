/*
 * A modal date-range dialog that starts with the caller's two dates in its pickers and copies the
 * chosen dates into the public fields m_dtVon and m_dtBis when OK is pressed. The copy happens
 * only if the start is not after the end, and only then is DialogResult set to OK. Callers read
 * the two fields after the dialog returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace LanlaZo
{
	/// <summary>
	/// Zusammenfassung für PPCDatumsEingabe.
	/// </summary>
	public class PPCDatumsEingabe : HISForm.AI_Form
	{
		#region Variablendeklarationen

		// public Variablen
		public System.DateTime m_dtVon;
		/// <summary>
		/// If the dialog ends without a successful OK, both public fields keep the values that were
		/// passed to the constructor.
		/// </summary>
		public System.DateTime m_dtBis;

		// private Controls 
		private System.Windows.Forms.Button BtnOK;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.DateTimePicker m_dtPickVon;
		private System.Windows.Forms.DateTimePicker m_dtPickBis;
		private System.ComponentModel.Container components = null;
		#endregion Variablendeklarationen

		/// <summary>
		/// Initialisierung Eingabemaske
		/// </summary>
		public PPCDatumsEingabe(DateTime dtVon, DateTime dtBis)
		{
			InitializeComponent();
			// InitializeComponent must run first so the pickers exist. A date outside a picker's
			// MinDate/MaxDate range throws here.
			m_dtPickVon.Value = dtVon;
			m_dtVon = dtVon;
			m_dtPickBis.Value = dtBis;
			m_dtBis = dtBis;
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung.
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.BtnOK = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.m_dtPickVon = new System.Windows.Forms.DateTimePicker();
			this.m_dtPickBis = new System.Windows.Forms.DateTimePicker();
			this.SuspendLayout();
			// 
			// BtnOK
			// 
			this.BtnOK.Location = new System.Drawing.Point(101, 168);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.Size = new System.Drawing.Size(73, 41);
			this.BtnOK.TabIndex = 5;
			this.BtnOK.Text = "&OK";
			this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(5, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(267, 24);
			this.label1.TabIndex = 0;
			this.label1.Text = "Bitte geben Sie den Aufnahme-/Importzeitraum an:";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 56);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(64, 23);
			this.label2.TabIndex = 1;
			this.label2.Text = "Beginn";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 104);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(64, 23);
			this.label3.TabIndex = 3;
			this.label3.Text = "Ende";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// m_dtPickVon
			// 
			this.m_dtPickVon.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.m_dtPickVon.Location = new System.Drawing.Point(81, 59);
			this.m_dtPickVon.Name = "m_dtPickVon";
			this.m_dtPickVon.Size = new System.Drawing.Size(112, 20);
			this.m_dtPickVon.TabIndex = 2;
			// 
			// m_dtPickBis
			// 
			this.m_dtPickBis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.m_dtPickBis.Location = new System.Drawing.Point(81, 107);
			this.m_dtPickBis.Name = "m_dtPickBi";
			this.m_dtPickBis.Size = new System.Drawing.Size(112, 20);
			this.m_dtPickBis.TabIndex = 4;
			// 
			// PPCDatumsEingabe
			// 
			this.AcceptButtonAI = this.BtnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(274, 216);
			this.Controls.Add(this.m_dtPickVon);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.BtnOK);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.m_dtPickBis);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PPCDatumsEingabe";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "";
			this.ResumeLayout(false);

		}
		#endregion

		#region Gestion OK/Cancel buttons
		private void BtnOK_Click(object sender, System.EventArgs e)
		{	
			System.DateTime dtBis;
			System.DateTime dtVon;
			dtBis = m_dtPickBis.Value;
			// Equal start and end dates are accepted, and only a start strictly later than the end
			// is rejected. On rejection the dialog stays open and neither field changes.
			if (m_dtPickVon.Value > dtBis)
			{
				MessageBox.Show(this,"Bitte geben Sie einen gültigen Zeitraum ein.","", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			else
			{
				dtVon = m_dtPickVon.Value;
				m_dtVon = dtVon;
				dtBis = m_dtPickBis.Value;
				m_dtBis = dtBis;
				// BtnOK has no DialogResult of its own, so this assignment is what ends the modal
				// dialog.
				this.DialogResult = DialogResult.OK;
			}
		}
		#endregion Gestion OK/Cancel buttons
	}
}
