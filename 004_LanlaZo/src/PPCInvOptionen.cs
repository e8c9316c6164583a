/*
 * A dialog for two startup options: which entries are loaded automatically when the program
 * starts, and which are loaded after an import. The constructor fills every caption from DBGetText
 * text ids and disables the four filter-based choices when bWinInv is false. It then calls
 * iniDaten(true), which reads two integer codes from the user ini section InvOptionen and checks
 * the matching radio buttons. The OK click calls iniDaten(false), which writes the checked choices
 * back as codes 0 to 6. Cancel writes nothing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using MiroRo;
using System.Windows.Forms;
using HISForm;

namespace LanlaZo
{
	/// <summary>
	/// Zusammenfassung für PPCInvOptionen.
	/// </summary>
	public class PPCInvOptionen : AI_Form
	{
		private System.Windows.Forms.Button BtnOK;
		private System.Windows.Forms.Button BtnAbbrechen;
		private System.Windows.Forms.GroupBox GrpBoxLaden;
		private System.Windows.Forms.RadioButton RdoLadenAlle;
		private System.Windows.Forms.Label LblLaden;
		private System.Windows.Forms.RadioButton RdoLadenNein;
		private System.Windows.Forms.RadioButton RdoLadenGebuchte;
		private System.Windows.Forms.RadioButton RdoLadenNichtGebuchte;
		private System.Windows.Forms.RadioButton RdoLadenLetzte;
		private System.Windows.Forms.GroupBox GrpBoxImport;
		private System.Windows.Forms.RadioButton RdoImportGebuchte;
		private System.Windows.Forms.RadioButton RdoImportNie;
		private System.Windows.Forms.Label LblImport;
		private System.Windows.Forms.RadioButton RdoImportAlle;
		private System.Windows.Forms.RadioButton RdoImportNichtGebuchte;
		private System.Windows.Forms.RadioButton RdoImportLetzte;
		private System.Windows.Forms.RadioButton RdoLadenPassendeNichtGebuchte;
		private System.Windows.Forms.RadioButton RdoImportPassendeNichtGebuchte;
		private System.Windows.Forms.RadioButton RdoLadenAllePassenden;
		private System.Windows.Forms.RadioButton RdoImportAllePassenden;
		private System.ComponentModel.Container components = null;

		public PPCInvOptionen(bool bWinInv)
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();

			this.Text = TaldeVik.DBCode.DBGetText (101, 6, 0);

			BtnOK.Text = TaldeVik.DBCode.DBGetText (32, 1, 100035);
			BtnAbbrechen.Text = TaldeVik.DBCode.DBGetText (32, 1, 100036);

			RdoLadenGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 1);
			RdoLadenNein.Text = TaldeVik.DBCode.DBGetText (101, 6, 2);
			LblLaden.Text = TaldeVik.DBCode.DBGetText (101, 6, 3);
			RdoLadenAlle.Text = TaldeVik.DBCode.DBGetText (101, 6, 4);
			RdoLadenNichtGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 5);
			RdoLadenPassendeNichtGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 13);			
			RdoLadenLetzte.Text = TaldeVik.DBCode.DBGetText (101, 6, 6);

			RdoImportGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 7);
			RdoImportNie.Text = TaldeVik.DBCode.DBGetText (101, 6, 8);
			LblImport.Text = TaldeVik.DBCode.DBGetText (101, 6, 9);
			RdoImportAlle.Text = TaldeVik.DBCode.DBGetText (101, 6, 10);
			RdoImportNichtGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 11);
			RdoImportPassendeNichtGebuchte.Text = TaldeVik.DBCode.DBGetText (101, 6, 14);			
			RdoImportLetzte.Text = TaldeVik.DBCode.DBGetText (101, 6, 12);

			// Both "all filtered" buttons use the same text id 15.
			RdoLadenAllePassenden.Text = TaldeVik.DBCode.DBGetText (101, 6, 15);
			RdoImportAllePassenden.Text = TaldeVik.DBCode.DBGetText (101, 6, 15);

			// iniDaten reads the Enabled state of the filter buttons to choose its default value,
			// so this block must run before iniDaten(true).
			if (!bWinInv)
			{
				RdoLadenPassendeNichtGebuchte.Enabled = false;
				RdoLadenAllePassenden.Enabled = false;
				RdoImportPassendeNichtGebuchte.Enabled = false;
				RdoImportAllePassenden.Enabled = false;
			}

			iniDaten(true);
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
			this.BtnAbbrechen = new System.Windows.Forms.Button();
			this.GrpBoxLaden = new System.Windows.Forms.GroupBox();
			this.RdoLadenGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoLadenNein = new System.Windows.Forms.RadioButton();
			this.LblLaden = new System.Windows.Forms.Label();
			this.RdoLadenAlle = new System.Windows.Forms.RadioButton();
			this.RdoLadenNichtGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoLadenLetzte = new System.Windows.Forms.RadioButton();
			this.RdoLadenPassendeNichtGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoLadenAllePassenden = new System.Windows.Forms.RadioButton();
			this.GrpBoxImport = new System.Windows.Forms.GroupBox();
			this.RdoImportGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoImportNie = new System.Windows.Forms.RadioButton();
			this.LblImport = new System.Windows.Forms.Label();
			this.RdoImportAlle = new System.Windows.Forms.RadioButton();
			this.RdoImportNichtGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoImportLetzte = new System.Windows.Forms.RadioButton();
			this.RdoImportPassendeNichtGebuchte = new System.Windows.Forms.RadioButton();
			this.RdoImportAllePassenden = new System.Windows.Forms.RadioButton();
			this.GrpBoxLaden.SuspendLayout();
			this.GrpBoxImport.SuspendLayout();
			this.SuspendLayout();
			// 
			// BtnOK
			// 
			this.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.BtnOK.Location = new System.Drawing.Point(416, 344);
			this.BtnOK.Name = "BtnOK";
			this.BtnOK.Size = new System.Drawing.Size(73, 41);
			this.BtnOK.TabIndex = 2;
			this.BtnOK.Text = "&OK";
			this.BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// BtnAbbrechen
			// 
			this.BtnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.BtnAbbrechen.Location = new System.Drawing.Point(488, 344);
			this.BtnAbbrechen.Name = "BtnAbbrechen";
			this.BtnAbbrechen.Size = new System.Drawing.Size(74, 41);
			this.BtnAbbrechen.TabIndex = 3;
			this.BtnAbbrechen.Text = "&Abbrechen";
			// 
			// GrpBoxLaden
			// 
			this.GrpBoxLaden.Controls.Add(this.RdoLadenGebuchte);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenNein);
			this.GrpBoxLaden.Controls.Add(this.LblLaden);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenAlle);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenNichtGebuchte);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenLetzte);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenPassendeNichtGebuchte);
			this.GrpBoxLaden.Controls.Add(this.RdoLadenAllePassenden);
			this.GrpBoxLaden.Location = new System.Drawing.Point(13, 28);
			this.GrpBoxLaden.Name = "GrpBoxLaden";
			this.GrpBoxLaden.Size = new System.Drawing.Size(267, 292);
			this.GrpBoxLaden.TabIndex = 0;
			this.GrpBoxLaden.TabStop = false;
			// 
			// RdoLadenGebuchte
			// 
			this.RdoLadenGebuchte.Location = new System.Drawing.Point(13, 192);
			this.RdoLadenGebuchte.Name = "RdoLadenGebuchte";
			this.RdoLadenGebuchte.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenGebuchte.TabIndex = 5;
			this.RdoLadenGebuchte.Text = "gebuchte Aufnahmen";
			// 
			// RdoLadenNein
			// 
			this.RdoLadenNein.Location = new System.Drawing.Point(13, 64);
			this.RdoLadenNein.Name = "RdoLadenNein";
			this.RdoLadenNein.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenNein.TabIndex = 1;
			this.RdoLadenNein.Text = "nie";
			// 
			// LblLaden
			// 
			this.LblLaden.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.LblLaden.Location = new System.Drawing.Point(13, 21);
			this.LblLaden.Name = "LblLaden";
			this.LblLaden.Size = new System.Drawing.Size(248, 28);
			this.LblLaden.TabIndex = 0;
			this.LblLaden.Text = "Aufnahmen beim &Starten automatisch laden";
			// 
			// RdoLadenAlle
			// 
			this.RdoLadenAlle.Location = new System.Drawing.Point(13, 160);
			this.RdoLadenAlle.Name = "RdoLadenAlle";
			this.RdoLadenAlle.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenAlle.TabIndex = 4;
			this.RdoLadenAlle.Text = "alle";
			// 
			// RdoLadenNichtGebuchte
			// 
			this.RdoLadenNichtGebuchte.Location = new System.Drawing.Point(13, 256);
			this.RdoLadenNichtGebuchte.Name = "RdoLadenNichtGebuchte";
			this.RdoLadenNichtGebuchte.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenNichtGebuchte.TabIndex = 7;
			this.RdoLadenNichtGebuchte.Text = "alle nicht gebuchten Aufnahmen";
			// 
			// RdoLadenLetzte
			// 
			this.RdoLadenLetzte.Location = new System.Drawing.Point(13, 96);
			this.RdoLadenLetzte.Name = "RdoLadenLetzte";
			this.RdoLadenLetzte.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenLetzte.TabIndex = 2;
			this.RdoLadenLetzte.Text = "wie bei der letzten Bearbeitung";
			// 
			// RdoLadenPassendeNichtGebuchte
			// 
			this.RdoLadenPassendeNichtGebuchte.Location = new System.Drawing.Point(13, 224);
			this.RdoLadenPassendeNichtGebuchte.Name = "RdoLadenPassendeNichtGebuchte";
			this.RdoLadenPassendeNichtGebuchte.Size = new System.Drawing.Size(248, 24);
			this.RdoLadenPassendeNichtGebuchte.TabIndex = 6;
			this.RdoLadenPassendeNichtGebuchte.Text = "gefilterte nicht gebuchte Aufnahmen";
			// 
			// RdoLadenAllePassenden
			// 
			this.RdoLadenAllePassenden.Location = new System.Drawing.Point(13, 128);
			this.RdoLadenAllePassenden.Name = "RdoLadenAllePassenden";
			this.RdoLadenAllePassenden.Size = new System.Drawing.Size(248, 21);
			this.RdoLadenAllePassenden.TabIndex = 3;
			this.RdoLadenAllePassenden.Text = "alle gefilterten Aufnahmen";
			// 
			// GrpBoxImport
			// 
			this.GrpBoxImport.Controls.Add(this.RdoImportGebuchte);
			this.GrpBoxImport.Controls.Add(this.RdoImportNie);
			this.GrpBoxImport.Controls.Add(this.LblImport);
			this.GrpBoxImport.Controls.Add(this.RdoImportAlle);
			this.GrpBoxImport.Controls.Add(this.RdoImportNichtGebuchte);
			this.GrpBoxImport.Controls.Add(this.RdoImportLetzte);
			this.GrpBoxImport.Controls.Add(this.RdoImportPassendeNichtGebuchte);
			this.GrpBoxImport.Controls.Add(this.RdoImportAllePassenden);
			this.GrpBoxImport.Location = new System.Drawing.Point(298, 28);
			this.GrpBoxImport.Name = "GrpBoxImport";
			this.GrpBoxImport.Size = new System.Drawing.Size(267, 292);
			this.GrpBoxImport.TabIndex = 1;
			this.GrpBoxImport.TabStop = false;
			// 
			// RdoImportGebuchte
			// 
			this.RdoImportGebuchte.Location = new System.Drawing.Point(13, 192);
			this.RdoImportGebuchte.Name = "RdoImportGebuchte";
			this.RdoImportGebuchte.Size = new System.Drawing.Size(248, 21);
			this.RdoImportGebuchte.TabIndex = 5;
			this.RdoImportGebuchte.Text = "gebuchte Aufnahmen";
			// 
			// RdoImportNie
			// 
			this.RdoImportNie.Location = new System.Drawing.Point(13, 64);
			this.RdoImportNie.Name = "RdoImportNie";
			this.RdoImportNie.Size = new System.Drawing.Size(248, 21);
			this.RdoImportNie.TabIndex = 1;
			this.RdoImportNie.Text = "nie";
			// 
			// LblImport
			// 
			this.LblImport.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.LblImport.Location = new System.Drawing.Point(13, 21);
			this.LblImport.Name = "LblImport";
			this.LblImport.Size = new System.Drawing.Size(248, 28);
			this.LblImport.TabIndex = 0;
			this.LblImport.Text = "Aufnahmen nach &Import automatisch laden";
			// 
			// RdoImportAlle
			// 
			this.RdoImportAlle.Location = new System.Drawing.Point(13, 160);
			this.RdoImportAlle.Name = "RdoImportAlle";
			this.RdoImportAlle.Size = new System.Drawing.Size(248, 21);
			this.RdoImportAlle.TabIndex = 4;
			this.RdoImportAlle.Text = "alle";
			// 
			// RdoImportNichtGebuchte
			// 
			this.RdoImportNichtGebuchte.Location = new System.Drawing.Point(13, 256);
			this.RdoImportNichtGebuchte.Name = "RdoImportNichtGebuchte";
			this.RdoImportNichtGebuchte.Size = new System.Drawing.Size(248, 21);
			this.RdoImportNichtGebuchte.TabIndex = 7;
			this.RdoImportNichtGebuchte.Text = "alle nicht gebuchten Aufnahmen";
			// 
			// RdoImportLetzte
			// 
			this.RdoImportLetzte.Location = new System.Drawing.Point(13, 96);
			this.RdoImportLetzte.Name = "RdoImportLetzte";
			this.RdoImportLetzte.Size = new System.Drawing.Size(248, 21);
			this.RdoImportLetzte.TabIndex = 2;
			this.RdoImportLetzte.Text = "aktuelle Auswahl";
			// 
			// RdoImportPassendeNichtGebuchte
			// 
			this.RdoImportPassendeNichtGebuchte.Location = new System.Drawing.Point(13, 224);
			this.RdoImportPassendeNichtGebuchte.Name = "RdoImportPassendeNichtGebuchte";
			this.RdoImportPassendeNichtGebuchte.Size = new System.Drawing.Size(248, 21);
			this.RdoImportPassendeNichtGebuchte.TabIndex = 6;
			this.RdoImportPassendeNichtGebuchte.Text = "gefilterte nicht gebuchte Aufnahmen";
			// 
			// RdoImportAllePassenden
			// 
			this.RdoImportAllePassenden.Location = new System.Drawing.Point(13, 128);
			this.RdoImportAllePassenden.Name = "RdoImportAllePassenden";
			this.RdoImportAllePassenden.Size = new System.Drawing.Size(248, 21);
			this.RdoImportAllePassenden.TabIndex = 3;
			this.RdoImportAllePassenden.Text = "alle gefilterten Aufnahmen";
			// 
			// PPCInvOptionen
			// 
			this.AcceptButtonAI = this.BtnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.BtnAbbrechen;
			this.ClientSize = new System.Drawing.Size(578, 392);
			this.Controls.Add(this.GrpBoxImport);
			this.Controls.Add(this.GrpBoxLaden);
			this.Controls.Add(this.BtnOK);
			this.Controls.Add(this.BtnAbbrechen);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "PPCInvOptionen";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Optionen";
			this.Load += new System.EventHandler(this.PPCInvOptionen_Load);
			this.GrpBoxLaden.ResumeLayout(false);
			this.GrpBoxImport.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void PPCInvOptionen_Load(object sender, System.EventArgs e)
		{
		
		}

		/// <summary>
		/// The designer gives BtnOK DialogResult.OK, so the form closes after this handler has
		/// saved the settings.
		/// </summary>
		private void BtnOK_Click(System.Object sender, System.EventArgs e)
		{
			iniDaten(false);
		}

		private void iniDaten(bool bLesen)
		{
			int iSet;
			// The read branch and the write branch share this section and these keys. Both
			// branches also share the code order below, so a change to one must be matched in the
			// other.
			string sSection = "InvOptionen";
			string sKeyLaden = "AutoLaden";
			string sKeyImport = "AutoLadenImport";

			if(bLesen) 
			{ 
				// The third argument is 6 when the filtered choices are enabled and 0 otherwise.
				// The returned code minus 1 selects the case. For example, 6 becomes 5 and checks
				// RdoLadenAllePassenden, while 0 becomes -1 and falls to default, checking
				// RdoLadenNein. A stored 5 or 6 still checks its button even when that button is
				// disabled.
				switch (MiroRoNET.GetIniUserApp(sSection, sKeyLaden, RdoLadenAllePassenden.Enabled ? 6 : 0) - 1) 
				{
					case 0: RdoLadenLetzte.Checked = true;
						break;
					case 1:RdoLadenAlle.Checked = true;
						break;
					case 2: RdoLadenGebuchte.Checked = true;
						break;
					case 3: RdoLadenNichtGebuchte.Checked = true;
						break;
					case 4: RdoLadenPassendeNichtGebuchte.Checked = true;
						break;
					case 5: RdoLadenAllePassenden.Checked = true;
						break;
					default: RdoLadenNein.Checked = true;
						break;
				}
				// This uses the same code-to-button mapping as the load setting, applied to the
				// import key and the import buttons.
				switch (MiroRoNET.GetIniUserApp(sSection, sKeyImport, RdoImportAllePassenden.Enabled ? 6 : 0) - 1) 
				{
					case 0: RdoImportLetzte.Checked = true;
						break;
					case 1:RdoImportAlle.Checked = true;
						break;
					case 2: RdoImportGebuchte.Checked = true;
						break;
					case 3: RdoImportNichtGebuchte.Checked = true;
						break;
					case 4: RdoImportPassendeNichtGebuchte.Checked = true;
						break;
					case 5: RdoImportAllePassenden.Checked = true;
						break;
					default: RdoImportNie.Checked = true;
						break;
				}
			}
			else
			{ 
				// The checked button maps to codes 1 to 6 in the same order as the read cases, and
				// iSet stays 0 when the "nie" button is checked. For example,
				// RdoLadenNichtGebuchte writes 4, which reads back as case 3.
				iSet = 0;
				if(RdoLadenLetzte.Checked) iSet = 1;
				else
					if(RdoLadenAlle.Checked) iSet = 2;
				else
					if(RdoLadenGebuchte.Checked) iSet = 3;
				else
					if(RdoLadenNichtGebuchte.Checked) iSet = 4;
				else
					if(RdoLadenPassendeNichtGebuchte.Checked) iSet = 5;
				else
					if(RdoLadenAllePassenden.Checked) iSet = 6;
				// The code is stored as text. The argument order is value, section, key, which
				// differs from the read call.
				MiroRoNET.SetIniUserApp(iSet.ToString(), sSection, sKeyLaden);
				// iSet is reset so the import code does not inherit the load code when the import
				// "nie" button is checked.
				iSet = 0;
				if(RdoImportLetzte.Checked) iSet = 1;
				else
					if(RdoImportAlle.Checked) iSet = 2;
				else
					if(RdoImportGebuchte.Checked) iSet = 3;
				else
					if(RdoImportNichtGebuchte.Checked) iSet = 4;
				else
					if(RdoImportPassendeNichtGebuchte.Checked) iSet = 5;
				else
					if(RdoImportAllePassenden.Checked) iSet = 6;
				MiroRoNET.SetIniUserApp(iSet.ToString(), sSection, sKeyImport);

			}
		}
	}
}
