/*
 * Shows the chosen lists (one by ID and name, several as a count) and the record counts per table,
 * with one checkbox per table. On OK it checks the combination and copies the boxes into fields,
 * which the caller reads through getCUSTPROP, getCUSTLANG and getDEFCOLLS once ShowDialog returns
 * OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Linq;

namespace HisGui.WelneVel
{
	/// <summary>
	/// Asks which records of the chosen choice lists to delete: their values (CUSTPROP), their
	/// translations (CUSTLANG, only with translations) and the lists' definitions (DEFCOLLS), as
	/// frmCustProps_DefPropsLoeschen does for the attributes. A definition goes only together with
	/// its values and translations.
	/// </summary>
	public class frmCustProps_DefCollsLoeschen : HISForm.AI_Form
	{
		/// <summary>
		/// Key is a list's ID, value its name; the constructor replaces this instance with the
		/// caller's list, and only its count and, for one entry, its first pair are read.
		/// </summary>
		private SortedList<string, string> m_slistID_Name = new SortedList<string, string>();
		private bool m_bTrans;

		/// <summary>
		/// These stay false until OK passes the check, so after Abbrechen or closing the window all
		/// three read false.
		/// </summary>
		private bool m_bCUSTPROP;
		private bool m_bCUSTLANG;
		private bool m_bDEFCOLLS;

		private HISForm.AI_Label lblID;
		private HISForm.AI_Label lblName;
		private HISForm.AI_CheckBox chkCUSTPROP;
		private HISForm.AI_Label lblCUSTPROP;
		private HISForm.AI_CheckBox chkCUSTLANG;
		private HISForm.AI_Label lblCUSTLANG;
		private HISForm.AI_CheckBox chkDEFCOLLS;
		private HISForm.AI_Button btnOK;
		private HISForm.AI_Button btnAbbruch;

		public frmCustProps_DefCollsLoeschen(SortedList<string, string> slistID_Name, int iAnzahlCUSTPROP, bool bTrans, int iAnzahlCUSTLANG)
		{
			InitializeComponent();

			m_slistID_Name = slistID_Name;
			m_bTrans = bTrans;

			// Example: a single entry ("A1", "Farben") shows both ID and name, while three entries
			// show "3 Auswahl-Listen" and an empty name.
			if (m_slistID_Name.Count == 1)
			{
				lblID.Text = m_slistID_Name.ElementAt(0).Key;
				lblName.Text = m_slistID_Name.ElementAt(0).Value;
			}
			else
			{
				lblID.Text = String.Format("{0} Auswahl-Listen", m_slistID_Name.Count.ToString());
				lblName.Text = "";
			}
			// The designer texts "({0} Datensätze)" are format strings, so a count of 12 gives
			// "(12 Datensätze)".
			lblCUSTPROP.Text = String.Format(lblCUSTPROP.Text, iAnzahlCUSTPROP);
			lblCUSTLANG.Text = String.Format(lblCUSTLANG.Text, iAnzahlCUSTLANG);

			// without translations there is nothing in CUSTLANG to delete
			chkCUSTLANG.Checked = m_bTrans;
			chkCUSTLANG.Visible = m_bTrans;
			lblCUSTLANG.Visible = m_bTrans;
		}

		private void btnAbbruch_Click(object sender, EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Definition needs values and, only with translations, translations too; without
			// translations the hidden, unchecked CUSTLANG box is not looked at. After the message
			// the dialog stays open for another choice.
			if (chkDEFCOLLS.Checked && (!chkCUSTPROP.Checked || (m_bTrans && !chkCUSTLANG.Checked)))
			{
				if (m_bTrans)
					MessageBox.Show("Die Definition der Auswahl-Liste kann nur gelöscht werden, wenn auch ihre Werte und deren Übersetzungen gelöscht werden.");
				else
					MessageBox.Show("Die Definition der Auswahl-Liste kann nur gelöscht werden, wenn auch ihre Werte gelöscht werden.");
				return;
			}

			m_bCUSTPROP = chkCUSTPROP.Checked;
			m_bCUSTLANG = chkCUSTLANG.Checked;
			m_bDEFCOLLS = chkDEFCOLLS.Checked;

			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}

		public bool getCUSTPROP
		{
			get { return m_bCUSTPROP; }
		}

		public bool getCUSTLANG
		{
			get { return m_bCUSTLANG; }
		}

		public bool getDEFCOLLS
		{
			get { return m_bDEFCOLLS; }
		}

		private void InitializeComponent()
		{
			this.lblID = new HISForm.AI_Label();
			this.lblName = new HISForm.AI_Label();
			this.chkCUSTPROP = new HISForm.AI_CheckBox();
			this.lblCUSTPROP = new HISForm.AI_Label();
			this.chkCUSTLANG = new HISForm.AI_CheckBox();
			this.lblCUSTLANG = new HISForm.AI_Label();
			this.chkDEFCOLLS = new HISForm.AI_CheckBox();
			this.btnOK = new HISForm.AI_Button();
			this.btnAbbruch = new HISForm.AI_Button();
			this.SuspendLayout();
			this.lblID.Location = new System.Drawing.Point(12, 12);
			this.lblID.Name = "lblID";
			this.lblID.Size = new System.Drawing.Size(150, 20);
			this.lblID.Text = "-";
			this.lblName.Location = new System.Drawing.Point(168, 12);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(300, 20);
			this.lblName.Text = "-";
			this.chkCUSTPROP.Checked = true;
			this.chkCUSTPROP.Location = new System.Drawing.Point(12, 44);
			this.chkCUSTPROP.Name = "chkCUSTPROP";
			this.chkCUSTPROP.Size = new System.Drawing.Size(260, 22);
			this.chkCUSTPROP.TabIndex = 0;
			this.chkCUSTPROP.Text = "CUSTPROP (Werte der Auswahl-Liste)";
			this.lblCUSTPROP.Location = new System.Drawing.Point(278, 47);
			this.lblCUSTPROP.Name = "lblCUSTPROP";
			this.lblCUSTPROP.Size = new System.Drawing.Size(190, 20);
			this.lblCUSTPROP.Text = "({0} Datensätze)";
			this.chkCUSTLANG.Location = new System.Drawing.Point(12, 72);
			this.chkCUSTLANG.Name = "chkCUSTLANG";
			this.chkCUSTLANG.Size = new System.Drawing.Size(260, 22);
			this.chkCUSTLANG.TabIndex = 1;
			this.chkCUSTLANG.Text = "CUSTLANG (Übersetzungen der Werte)";
			this.lblCUSTLANG.Location = new System.Drawing.Point(278, 75);
			this.lblCUSTLANG.Name = "lblCUSTLANG";
			this.lblCUSTLANG.Size = new System.Drawing.Size(190, 20);
			this.lblCUSTLANG.Text = "({0} Datensätze)";
			this.chkDEFCOLLS.Location = new System.Drawing.Point(12, 100);
			this.chkDEFCOLLS.Name = "chkDEFCOLLS";
			this.chkDEFCOLLS.Size = new System.Drawing.Size(320, 22);
			this.chkDEFCOLLS.TabIndex = 2;
			this.chkDEFCOLLS.Text = "DEFCOLLS (Definition der Auswahl-Liste)";
			this.btnOK.Location = new System.Drawing.Point(302, 136);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(80, 26);
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnAbbruch.Location = new System.Drawing.Point(388, 136);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(80, 26);
			this.btnAbbruch.TabIndex = 4;
			this.btnAbbruch.Text = "Abbrechen";
			this.btnAbbruch.Click += new EventHandler(this.btnAbbruch_Click);
			this.ClientSize = new System.Drawing.Size(480, 174);
			this.Controls.AddRange(new Control[] { this.lblID, this.lblName, this.chkCUSTPROP, this.lblCUSTPROP, this.chkCUSTLANG,
				this.lblCUSTLANG, this.chkDEFCOLLS, this.btnOK, this.btnAbbruch });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmCustProps_DefCollsLoeschen";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Auswahl-Listen löschen";
			this.ResumeLayout(false);
		}
	}
}
