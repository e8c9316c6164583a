/*
 * Shows a print-options dialog for one report directory: it lists the report layouts and printers
 * found for that directory and preselects the stored layout, printer and page orientation. The
 * stored settings come from getWINDRUCKData, and the instant-print flag comes from an INI file
 * when one is given. OK writes the choice back through setWINDRUCKData and, under the same
 * conditions as it was read, writes the flag back to the INI. The caller then reads the result
 * through the public properties, which query the controls directly.
 */
using System;
using System.Drawing;
using System.IO;
using System.Drawing.Printing;
using System.Windows.Forms;
using Infragistics.Win;

namespace HisGui.Drucken
{
	public class frmDruckOptionen : HISForm.AI_Form
	{
		#region private Felder

		String m_strReportVerzeichnis;
		bool m_bSofortdruckSichtbar = true;
		string m_strSofortdruckINI = string.Empty;
		string m_strReport = string.Empty;
		/// <summary>
		/// Position of the caller's requested report (m_strReport) in lbReports, or -1 while it has
		/// not been found; Load fills it, and a hit overrides the stored report when choosing the
		/// selection.
		/// </summary>
		int m_iIndexGefunden = -1;

		#endregion

		#region Steuerelemente

		internal HISForm.AI_RadioButton radSeitenausrichtungQuer;
		internal HISForm.AI_RadioButton radSeitenausrichtungHoch;
		internal HISForm.AI_CheckBox chkSofortdruck;
		internal System.Windows.Forms.ListBox lbReports;
		internal HISForm.AI_Button btnOK;
		internal HISForm.AI_Button btnAbbruch;
		internal HISForm.AI_Label lblDrucker;
		internal HISForm.AI_Label lblSeitenausrichtung;
		internal HISForm.AI_Label lblReports;
		internal System.Windows.Forms.ListBox lbDrucker;

		#endregion

		#region Dispose

		private System.ComponentModel.IContainer components;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region InitializeComponent

		private void InitializeComponent()
		{
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			this.radSeitenausrichtungQuer = new HISForm.AI_RadioButton();
			this.radSeitenausrichtungHoch = new HISForm.AI_RadioButton();
			this.chkSofortdruck = new HISForm.AI_CheckBox();
			this.lbReports = new System.Windows.Forms.ListBox();
			this.btnOK = new HISForm.AI_Button();
			this.btnAbbruch = new HISForm.AI_Button();
			this.lblDrucker = new HISForm.AI_Label();
			this.lblSeitenausrichtung = new HISForm.AI_Label();
			this.lblReports = new HISForm.AI_Label();
			this.lbDrucker = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			// 
			// radSeitenausrichtungQuer
			// 
			this.radSeitenausrichtungQuer.AutoSize = true;
			this.radSeitenausrichtungQuer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radSeitenausrichtungQuer.Location = new System.Drawing.Point(465, 283);
			this.radSeitenausrichtungQuer.Name = "radSeitenausrichtungQuer";
			this.radSeitenausrichtungQuer.Size = new System.Drawing.Size(96, 20);
			this.radSeitenausrichtungQuer.TabIndex = 37;
			this.radSeitenausrichtungQuer.TabStop = true;
			this.radSeitenausrichtungQuer.Text = "quer|5, 5, 14";
			this.radSeitenausrichtungQuer.UseVisualStyleBackColor = true;
			// 
			// radSeitenausrichtungHoch
			// 
			this.radSeitenausrichtungHoch.AutoSize = true;
			this.radSeitenausrichtungHoch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.radSeitenausrichtungHoch.Location = new System.Drawing.Point(465, 264);
			this.radSeitenausrichtungHoch.Name = "radSeitenausrichtungHoch";
			this.radSeitenausrichtungHoch.Size = new System.Drawing.Size(98, 20);
			this.radSeitenausrichtungHoch.TabIndex = 36;
			this.radSeitenausrichtungHoch.TabStop = true;
			this.radSeitenausrichtungHoch.Text = "hoch|5, 5, 13";
			this.radSeitenausrichtungHoch.UseVisualStyleBackColor = true;
			// 
			// chkSofortdruck
			// 
			this.chkSofortdruck.AutoSize = true;
			this.chkSofortdruck.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.chkSofortdruck.Location = new System.Drawing.Point(465, 309);
			this.chkSofortdruck.Name = "chkSofortdruck";
			this.chkSofortdruck.Size = new System.Drawing.Size(138, 20);
			this.chkSofortdruck.TabIndex = 35;
			this.chkSofortdruck.Text = "&Sofortdruck|5, 5, 15";
			this.chkSofortdruck.UseVisualStyleBackColor = true;
			// 
			// lbReports
			// 
			this.lbReports.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbReports.FormattingEnabled = true;
			this.lbReports.ItemHeight = 16;
			this.lbReports.Location = new System.Drawing.Point(22, 34);
			this.lbReports.Name = "lbReports";
			this.lbReports.ScrollAlwaysVisible = true;
			this.lbReports.Size = new System.Drawing.Size(600, 180);
			this.lbReports.TabIndex = 33;
			// 
			// btnOK
			// 
			appearance1.TextHAlignAsString = "Center";
			appearance1.TextVAlignAsString = "Middle";
			this.btnOK.Appearance = appearance1;
			this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnOK.Location = new System.Drawing.Point(542, 412);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(80, 23);
			this.btnOK.TabIndex = 28;
			this.btnOK.Text = "OK|32,1,10035";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnAbbruch
			// 
			appearance2.TextHAlignAsString = "Center";
			appearance2.TextVAlignAsString = "Middle";
			this.btnAbbruch.Appearance = appearance2;
			this.btnAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnAbbruch.Location = new System.Drawing.Point(22, 412);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(80, 23);
			this.btnAbbruch.TabIndex = 29;
			this.btnAbbruch.Text = "Abbrechen|32,1,100036";
			this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
			// 
			// lblDrucker
			// 
			this.lblDrucker.AutoSize = true;
			this.lblDrucker.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDrucker.Location = new System.Drawing.Point(19, 226);
			this.lblDrucker.Name = "lblDrucker";
			this.lblDrucker.Size = new System.Drawing.Size(166, 16);
			this.lblDrucker.TabIndex = 31;
			this.lblDrucker.Text = "verfügbare &Drucker|5, 5, 10";
			// 
			// lblSeitenausrichtung
			// 
			this.lblSeitenausrichtung.AutoSize = true;
			this.lblSeitenausrichtung.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSeitenausrichtung.Location = new System.Drawing.Point(465, 245);
			this.lblSeitenausrichtung.Name = "lblSeitenausrichtung";
			this.lblSeitenausrichtung.Size = new System.Drawing.Size(157, 16);
			this.lblSeitenausrichtung.TabIndex = 30;
			this.lblSeitenausrichtung.Text = "Seiten&ausrichtung|5, 5, 12";
			// 
			// lblReports
			// 
			this.lblReports.AutoSize = true;
			this.lblReports.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblReports.Location = new System.Drawing.Point(19, 15);
			this.lblReports.Name = "lblReports";
			this.lblReports.Size = new System.Drawing.Size(159, 16);
			this.lblReports.TabIndex = 32;
			this.lblReports.Text = "verfügbare &Layouts|5, 5, 8";
			// 
			// lbDrucker
			// 
			this.lbDrucker.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbDrucker.FormattingEnabled = true;
			this.lbDrucker.ItemHeight = 16;
			this.lbDrucker.Location = new System.Drawing.Point(22, 245);
			this.lbDrucker.Name = "lbDrucker";
			this.lbDrucker.ScrollAlwaysVisible = true;
			this.lbDrucker.Size = new System.Drawing.Size(426, 148);
			this.lbDrucker.TabIndex = 34;
			// 
			// frmDruckOptionen
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(640, 450);
			this.Controls.Add(this.lbReports);
			this.Controls.Add(this.lbDrucker);
			this.Controls.Add(this.radSeitenausrichtungQuer);
			this.Controls.Add(this.radSeitenausrichtungHoch);
			this.Controls.Add(this.chkSofortdruck);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnAbbruch);
			this.Controls.Add(this.lblSeitenausrichtung);
			this.Controls.Add(this.lblReports);
			this.Controls.Add(this.lblDrucker);
			this.MinimumSize = new System.Drawing.Size(656, 488);
			this.Name = "frmDruckOptionen";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Druck-Optionen";
			this.Load += new System.EventHandler(this.frmDruckOptionen_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion InitializeComponent

		#region Form-Konstruktoren

		/// <summary>
		/// The private constructor only builds the controls; each public overload chains to the
		/// next shorter one and sets one more field, so omitted values keep their field defaults.
		/// </summary>
		private frmDruckOptionen()
		{
			InitializeComponent();
		}

		public frmDruckOptionen(string strReportVerzeichnis) : this()
		{
			m_strReportVerzeichnis = strReportVerzeichnis;
		}

		public frmDruckOptionen(string strReportVerzeichnis, bool bSofortdruckSichtbar) : this(strReportVerzeichnis)
		{
			m_bSofortdruckSichtbar = bSofortdruckSichtbar;
		}

		public frmDruckOptionen(string strReportVerzeichnis, bool bSofortdruckSichtbar, string strSofortdruckINI) : this(strReportVerzeichnis, bSofortdruckSichtbar)
		{
			m_strSofortdruckINI = strSofortdruckINI;
		}

		public frmDruckOptionen(string strReportVerzeichnis, bool bSofortdruckSichtbar, string strSofortdruckINI, string strReport) : this(strReportVerzeichnis, bSofortdruckSichtbar, strSofortdruckINI)
		{
			m_strReport = strReport;
		}

		#endregion Form-Konstruktoren

		#region Form-Events

		#region Form_Load

		private void frmDruckOptionen_Load(Object sender, System.EventArgs e)
		{
			String sReport;
			String sDrucker;
			String sSeitenausrichtung = "H";
			bool bSofortdruck = false;

			// At least four entries are needed: index 1 holds the report path (reduced to a bare
			// file name so it compares with list entries), 2 the printer and 3 the orientation
			// code; with fewer entries, nothing is preselected by name and portrait ("H") is used.
			String[] sWINDRUCK_Daten = MiroRo.Drucken.AI_DruckBasis.getWINDRUCKData(m_strReportVerzeichnis);  
			if (sWINDRUCK_Daten.Length >= 4)
			{
				sReport = Path.GetFileNameWithoutExtension(sWINDRUCK_Daten[1]);
				sDrucker = sWINDRUCK_Daten[2];
				sSeitenausrichtung = sWINDRUCK_Daten[3];
			}
			else
			{
				sReport = "";
				sDrucker = "";
				sSeitenausrichtung = "H";
			}
			
			if (m_bSofortdruckSichtbar)
			{
				chkSofortdruck.Visible = true;
				// The INI is read only when a path was given and the file exists, under section
				// "Druck_" plus the report directory; the value counts as set only when it equals
				// "TRUE" ignoring case, so the "True" written by OK reads back as set.
				if (m_strSofortdruckINI != string.Empty && File.Exists(m_strSofortdruckINI))
				{
					bSofortdruck = MiroRo.MiroRoNET.GetIni("Druck_" + m_strReportVerzeichnis, "Sofortdruck", 
														   "FALSE", m_strSofortdruckINI).ToUpper() == "TRUE";
				}
			}
			else
				chkSofortdruck.Visible = false;

			int iIndex = 0;
			int iIndex1 = -1;

			#region Alle verfügbaren Layouts laden

			iIndex = 0;
			iIndex1 = -1;
			lbReports.Items.Clear();

			String[] sPath = MiroRo.Drucken.AI_DruckBasis.getReports(m_strReportVerzeichnis);
			Array.Sort(sPath);
			foreach (String dmy in sPath)
			{
				String sReportName = Path.GetFileNameWithoutExtension(dmy);
				lbReports.Items.Add(sReportName);
				// Only the first matching name is kept, so duplicates after sorting select the
				// earliest one.
				if (iIndex1 == -1)
				{
					if (sReportName == sReport)
						iIndex1 = iIndex;
				}
				if (m_iIndexGefunden == -1)
				{
					if (sReportName == m_strReport)
						m_iIndexGefunden = iIndex;
				}
				iIndex++;
			}
			
			// Clamping turns "not found" (-1) into the first entry: with five entries and no
			// match, Max(-1,0)=0 and Min(0,4)=0; with an empty list, Min(0,-1)=-1 leaves nothing
			// selected.
			if (m_iIndexGefunden >= 0)
				lbReports.SelectedIndex = m_iIndexGefunden;
			else
				lbReports.SelectedIndex = Math.Min(Math.Max(iIndex1, 0), lbReports.Items.Count - 1);

			#endregion

			#region Alle verfügbaren Drucker laden

			iIndex = 0;
			iIndex1 = -1;
			lbDrucker.Items.Clear();
			// The printers the print engine prints on, sorted before listing.
			String[] sPrinters = MiroRo.Drucken.AI_DruckBasis.getDrucker();
			Array.Sort(sPrinters);
			foreach (String dmy in sPrinters)
			{
				lbDrucker.Items.Add(dmy);
				if (iIndex1 == -1)
				{
					if (dmy == sDrucker)
						iIndex1 = iIndex;
				}
				iIndex++;
			}
			lbDrucker.SelectedIndex = Math.Min(Math.Max(iIndex1, 0), lbDrucker.Items.Count - 1);

			#endregion

			#region Seitenausrichtung setzen

			// Any code other than "Q", including an empty one, gives portrait.
			if (sSeitenausrichtung == "Q")
				radSeitenausrichtungQuer.Checked = true;
			else
				radSeitenausrichtungHoch.Checked = true;

			#endregion

			chkSofortdruck.Checked = bSofortdruck;
		}

		#endregion Load

		#region btnAbbruch_Click

		private void btnAbbruch_Click(System.Object sender, System.EventArgs e)
		{
			base.DialogResult = DialogResult.Cancel;
			base.Close();
		}

		#endregion btnAbbruch_Click

		#region btnOK_Click

		private void btnOK_Click(System.Object sender, System.EventArgs e)
		{
			// The report is stored by its bare name, as shown in the list, and the orientation as
			// a landscape flag.
			MiroRo.Drucken.AI_DruckBasis.setWINDRUCKData(m_strReportVerzeichnis, lbReports.SelectedItem.ToString(), 
														 lbDrucker.SelectedItem.ToString(), radSeitenausrichtungQuer.Checked, true);
			// Sofortdruck merken
			if (m_bSofortdruckSichtbar && m_strSofortdruckINI != string.Empty && File.Exists(m_strSofortdruckINI))
			{
				MiroRo.MiroRoNET.SetIni(chkSofortdruck.Checked.ToString(), "Druck_" + m_strReportVerzeichnis, "Sofortdruck", m_strSofortdruckINI);
			}

			base.DialogResult = DialogResult.OK;
			base.Close();
		}

		#endregion btnOK_Click

		#endregion Form-Events

		#region Public-Eigenschaften

		/// <summary>
		/// These getters read the controls at call time; Seitenausrichtung uses the same "Q"/"H"
		/// codes that Load interprets.
		/// </summary>
		public String Report
		{
			get { return lbReports.SelectedItem.ToString(); }
		}

		public String Drucker
		{
			get { return lbDrucker.SelectedItem.ToString(); }
		}

		public String Seitenausrichtung
		{
			get
			{
				if (radSeitenausrichtungQuer.Checked)
					return "Q";
				else
					return "H";
			}
		}

		public bool Querformat
		{
			get { return radSeitenausrichtungQuer.Checked; }
		}

		public bool Sofortdruck
		{
			get { return chkSofortdruck.Checked; }
		}

		#endregion Public-Eigenschaften
	}
}
