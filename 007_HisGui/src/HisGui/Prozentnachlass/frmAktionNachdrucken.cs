/*
 * Modal prompt for a discount action ID. Enter and Esc trigger OK and Abbrechen, and the caller
 * reads AktionID afterwards.
 */
using System;
using System.Windows.Forms;

namespace HisGui.Prozentnachlass
{
	/// <summary>
	/// Asks for the ID of a percentage-discount action to print again.
	/// </summary>
	public class frmAktionNachdrucken : HISForm.AI_Form
	{
		private HISForm.AI_Label lblAktionID;
		private TextBox txtAktionID;
		private HISForm.AI_Button btnOK;
		private HISForm.AI_Button btnAbbruch;

		public frmAktionNachdrucken()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The action ID as typed.
		/// </summary>
		public string AktionID
		{
			// Empty if nothing was typed; at most 10 characters because of MaxLength.
			get { return txtAktionID.Text.Trim(); }
		}

		private void InitializeComponent()
		{
			this.lblAktionID = new HISForm.AI_Label();
			this.txtAktionID = new TextBox();
			this.btnOK = new HISForm.AI_Button();
			this.btnAbbruch = new HISForm.AI_Button();
			this.SuspendLayout();
			this.lblAktionID.Location = new System.Drawing.Point(12, 18);
			this.lblAktionID.Name = "lblAktionID";
			this.lblAktionID.Size = new System.Drawing.Size(90, 20);
			this.lblAktionID.Text = "Aktions-ID";
			this.txtAktionID.Location = new System.Drawing.Point(108, 15);
			this.txtAktionID.MaxLength = 10;
			this.txtAktionID.Name = "txtAktionID";
			this.txtAktionID.Size = new System.Drawing.Size(140, 22);
			this.txtAktionID.TabIndex = 0;
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(82, 52);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(80, 26);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			this.btnAbbruch.DialogResult = DialogResult.Cancel;
			this.btnAbbruch.Location = new System.Drawing.Point(168, 52);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(80, 26);
			this.btnAbbruch.TabIndex = 2;
			this.btnAbbruch.Text = "Abbrechen";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnAbbruch;
			this.ClientSize = new System.Drawing.Size(262, 90);
			this.Controls.Add(this.lblAktionID);
			this.Controls.Add(this.txtAktionID);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnAbbruch);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmAktionNachdrucken";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Aktion nachdrucken";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
