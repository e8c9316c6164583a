/*
 * Shows a modal dialog where the user sets a filter for customer selections: the open and done
 * status, a date range mode, a list of branches and one customer. On load, initControls sets
 * defaults, and leseINI then overwrites them from HISAUSWAHL.INI, using the section picked by the
 * mode given to the constructor. On OK, checkEingabe validates the controls, getFilterData copies
 * their state into the AuswahlFilter exposed by filterData, schreibeINI saves that object to the
 * same section, and the form is disposed. Branch numbers travel as one space-separated string
 * between the read-only text box, the INI and the collection. The customer number lives in a label
 * and is formatted six digits wide.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using Infragistics.Win.Misc;

using TaldeVik;
using HisGui;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.KundAuswahl;
using MiroRo.Kunden;

using HisUsr;

namespace HisAuswahlNet
{
	/// <summary>
	/// Filter für Kundenauswahlen
	/// </summary>
	/// <remarks>
	/// Aufrufliste:
	/// 
	/// Speichern der Einstellungen  	: s.schreibeINI()
	/// </remarks>
	public class frmFilter : HISForm.AI_Form
	{
		#region Konstanten

		/// <summary>
		/// The mode decides which INI section is read and written: filter uses "Filter" and druck
		/// uses "DruckFilter".
		/// </summary>
		public enum Modus
		{
			filter = 1,
			druck = 2
		}

		#endregion

		#region Attribute

		/// <summary>Filtereinstellungen</summary>
		private AuswahlFilter m_filterData = new AuswahlFilter();
		/// <summary>
		/// Holds a Modus value as an int. The constructor only ever stores 1 or 2 here.
		/// </summary>
		private int m_iMode;
		/// <summary>
		/// Passed to the customer lookup and to the customer selection dialog, so both work within
		/// the same mandant.
		/// </summary>
		private string m_strMandant;

		#endregion

		#region Windows Form Designer generated code


		private UltraButton btnOK;
		private UltraButton btnAbbrechen;
		internal System.Windows.Forms.GroupBox grpStatus;
		internal System.Windows.Forms.CheckBox chkStatusErledigt;
		internal System.Windows.Forms.CheckBox chkStatusOffen;
		internal System.Windows.Forms.GroupBox grpZeitraum;
		internal System.Windows.Forms.RadioButton radAlleZeitraum;
		internal System.Windows.Forms.Label lblBisZeitraum;
		internal System.Windows.Forms.DateTimePicker dtpBisZeitraum;
		internal System.Windows.Forms.RadioButton radSeitZeitraum;
		internal System.Windows.Forms.DateTimePicker dtpVonZeitraum;
		internal System.Windows.Forms.DateTimePicker dtpSeitZeitraum;
		internal System.Windows.Forms.RadioButton radVonZeitraum;
		internal System.Windows.Forms.GroupBox grpFiliale;
        internal System.Windows.Forms.Button btnFilialeAuswahl;
		internal System.Windows.Forms.TextBox txtFilialeAuswahl;
        internal System.Windows.Forms.RadioButton radFilialeAuswahl;
		internal System.Windows.Forms.RadioButton radFilialeAlle;
		private UltraButton btnKundenauswahl;
		internal System.Windows.Forms.RadioButton radKundeAlle;
		internal System.Windows.Forms.RadioButton radKundeAuswahl;
		private System.Windows.Forms.GroupBox grpKunde;
		private System.Windows.Forms.Label lblKundenNr;
		private System.Windows.Forms.Label lblKundenName;
		private System.Windows.Forms.Label lblKundenTelefon;
		private System.Windows.Forms.Label lblKundenTelefonTxt;
		private System.Windows.Forms.Label lblKundenNameTxt;
		private System.Windows.Forms.Label lblKundenNrTxt;
		
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Konstrucktor 
		/// </summary>
		/// <param name="strMandant">Mandant</param>
		/// <param name="iMode">Modus</param>
		public frmFilter(string strMandant, int iMode)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			m_strMandant = strMandant;
			// Gives the filter object an empty branch collection from the start. On OK,
			// getFilterData replaces it with the parsed text box contents.
			m_filterData.strcFilialen = new AI_StringCol();
			// Any other value, such as 0 or 7, falls back to filter, so leseINI and schreibeINI
			// always use one of the two known sections.
			switch (iMode)
			{
				case (int)Modus.filter:
				{
					m_iMode = (int)Modus.filter;
					break;
				}
				case (int)Modus.druck :
				{
					m_iMode = (int)Modus.druck;
					break;
				}
				default:
				{
					m_iMode = (int)Modus.filter;
					break;
				}
			}
		}

		/// <summary>
		/// Frees the designer component container only on an explicit dispose, then lets the base
		/// form release its own resources.
		/// </summary>
		override protected void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		#region Vom Windows Form-Designer generierter Code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmFilter));
			this.btnOK = new UltraButton();
			this.btnAbbrechen = new UltraButton();
			this.grpStatus = new System.Windows.Forms.GroupBox();
			this.chkStatusErledigt = new System.Windows.Forms.CheckBox();
			this.chkStatusOffen = new System.Windows.Forms.CheckBox();
			this.grpZeitraum = new System.Windows.Forms.GroupBox();
			this.radAlleZeitraum = new System.Windows.Forms.RadioButton();
			this.lblBisZeitraum = new System.Windows.Forms.Label();
			this.dtpBisZeitraum = new System.Windows.Forms.DateTimePicker();
			this.radSeitZeitraum = new System.Windows.Forms.RadioButton();
			this.dtpVonZeitraum = new System.Windows.Forms.DateTimePicker();
			this.dtpSeitZeitraum = new System.Windows.Forms.DateTimePicker();
			this.radVonZeitraum = new System.Windows.Forms.RadioButton();
			this.grpFiliale = new System.Windows.Forms.GroupBox();
			this.btnFilialeAuswahl = new System.Windows.Forms.Button();
			this.txtFilialeAuswahl = new System.Windows.Forms.TextBox();
			this.radFilialeAuswahl = new System.Windows.Forms.RadioButton();
			this.radFilialeAlle = new System.Windows.Forms.RadioButton();
			this.grpKunde = new System.Windows.Forms.GroupBox();
			this.lblKundenNrTxt = new System.Windows.Forms.Label();
			this.lblKundenNameTxt = new System.Windows.Forms.Label();
			this.lblKundenTelefonTxt = new System.Windows.Forms.Label();
			this.lblKundenTelefon = new System.Windows.Forms.Label();
			this.lblKundenName = new System.Windows.Forms.Label();
			this.lblKundenNr = new System.Windows.Forms.Label();
			this.btnKundenauswahl = new Infragistics.Win.Misc.UltraButton();
			this.radKundeAlle = new System.Windows.Forms.RadioButton();
			this.radKundeAuswahl = new System.Windows.Forms.RadioButton();
			this.grpStatus.SuspendLayout();
			this.grpZeitraum.SuspendLayout();
			this.grpFiliale.SuspendLayout();
			this.grpKunde.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(200, 440);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(104, 48);
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnAbbrechen
			// 
			this.btnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnAbbrechen.Location = new System.Drawing.Point(304, 440);
			this.btnAbbrechen.Name = "btnAbbrechen";
			this.btnAbbrechen.Size = new System.Drawing.Size(104, 48);
			this.btnAbbrechen.TabIndex = 5;
			this.btnAbbrechen.Text = "Abbrechen";
			this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
			// 
			// grpStatus
			// 
			this.grpStatus.Controls.Add(this.chkStatusErledigt);
			this.grpStatus.Controls.Add(this.chkStatusOffen);
			this.grpStatus.Location = new System.Drawing.Point(16, 16);
			this.grpStatus.Name = "grpStatus";
			this.grpStatus.Size = new System.Drawing.Size(392, 72);
			this.grpStatus.TabIndex = 0;
			this.grpStatus.TabStop = false;
			this.grpStatus.Text = "&Status";
			// 
			// chkStatusErledigt
			// 
			this.chkStatusErledigt.Location = new System.Drawing.Point(20, 40);
			this.chkStatusErledigt.Name = "chkStatusErledigt";
			this.chkStatusErledigt.Size = new System.Drawing.Size(155, 23);
			this.chkStatusErledigt.TabIndex = 1;
			this.chkStatusErledigt.Text = "erledigte Auswahlen";
			// 
			// chkStatusOffen
			// 
			this.chkStatusOffen.Location = new System.Drawing.Point(20, 16);
			this.chkStatusOffen.Name = "chkStatusOffen";
			this.chkStatusOffen.Size = new System.Drawing.Size(152, 24);
			this.chkStatusOffen.TabIndex = 0;
			this.chkStatusOffen.Text = "offene Auswahlen";
			// 
			// grpZeitraum
			// 
			this.grpZeitraum.Controls.Add(this.radAlleZeitraum);
			this.grpZeitraum.Controls.Add(this.lblBisZeitraum);
			this.grpZeitraum.Controls.Add(this.dtpBisZeitraum);
			this.grpZeitraum.Controls.Add(this.radSeitZeitraum);
			this.grpZeitraum.Controls.Add(this.dtpVonZeitraum);
			this.grpZeitraum.Controls.Add(this.dtpSeitZeitraum);
			this.grpZeitraum.Controls.Add(this.radVonZeitraum);
			this.grpZeitraum.Location = new System.Drawing.Point(16, 96);
			this.grpZeitraum.Name = "grpZeitraum";
			this.grpZeitraum.Size = new System.Drawing.Size(392, 96);
			this.grpZeitraum.TabIndex = 1;
			this.grpZeitraum.TabStop = false;
			this.grpZeitraum.Text = "&Ausstellungsdatum";
			// 
			// radAlleZeitraum
			// 
			this.radAlleZeitraum.Location = new System.Drawing.Point(20, 16);
			this.radAlleZeitraum.Name = "radAlleZeitraum";
			this.radAlleZeitraum.Size = new System.Drawing.Size(57, 24);
			this.radAlleZeitraum.TabIndex = 0;
			this.radAlleZeitraum.Text = "alle";
			this.radAlleZeitraum.Click += new System.EventHandler(this.radAlleZeitraum_Click);
			// 
			// lblBisZeitraum
			// 
			this.lblBisZeitraum.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
			this.lblBisZeitraum.Location = new System.Drawing.Point(200, 40);
			this.lblBisZeitraum.Name = "lblBisZeitraum";
			this.lblBisZeitraum.Size = new System.Drawing.Size(24, 20);
			this.lblBisZeitraum.TabIndex = 3;
			this.lblBisZeitraum.Text = "bis";
			this.lblBisZeitraum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// dtpBisZeitraum
			// 
			this.dtpBisZeitraum.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpBisZeitraum.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpBisZeitraum.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpBisZeitraum.Location = new System.Drawing.Point(240, 40);
			this.dtpBisZeitraum.Name = "dtpBisZeitraum";
			this.dtpBisZeitraum.Size = new System.Drawing.Size(104, 23);
			this.dtpBisZeitraum.TabIndex = 4;
			this.dtpBisZeitraum.Value = new System.DateTime(2004, 10, 27, 0, 0, 0, 0);
			// 
			// radSeitZeitraum
			// 
			this.radSeitZeitraum.Location = new System.Drawing.Point(20, 64);
			this.radSeitZeitraum.Name = "radSeitZeitraum";
			this.radSeitZeitraum.Size = new System.Drawing.Size(57, 20);
			this.radSeitZeitraum.TabIndex = 5;
			this.radSeitZeitraum.Text = "seit";
			this.radSeitZeitraum.Click += new System.EventHandler(this.radSeitZeitraum_Click);
			// 
			// dtpVonZeitraum
			// 
			this.dtpVonZeitraum.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpVonZeitraum.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpVonZeitraum.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpVonZeitraum.Location = new System.Drawing.Point(93, 40);
			this.dtpVonZeitraum.Name = "dtpVonZeitraum";
			this.dtpVonZeitraum.Size = new System.Drawing.Size(104, 23);
			this.dtpVonZeitraum.TabIndex = 2;
			this.dtpVonZeitraum.Value = new System.DateTime(2004, 10, 27, 0, 0, 0, 0);
			// 
			// dtpSeitZeitraum
			// 
			this.dtpSeitZeitraum.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpSeitZeitraum.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dtpSeitZeitraum.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpSeitZeitraum.Location = new System.Drawing.Point(93, 64);
			this.dtpSeitZeitraum.Name = "dtpSeitZeitraum";
			this.dtpSeitZeitraum.Size = new System.Drawing.Size(104, 23);
			this.dtpSeitZeitraum.TabIndex = 6;
			this.dtpSeitZeitraum.Value = new System.DateTime(2004, 10, 27, 0, 0, 0, 0);
			// 
			// radVonZeitraum
			// 
			this.radVonZeitraum.Location = new System.Drawing.Point(20, 40);
			this.radVonZeitraum.Name = "radVonZeitraum";
			this.radVonZeitraum.Size = new System.Drawing.Size(57, 20);
			this.radVonZeitraum.TabIndex = 1;
			this.radVonZeitraum.Text = "von";
			this.radVonZeitraum.Click += new System.EventHandler(this.radVonZeitraum_Click);
			// 
			// grpFiliale
			// 
			this.grpFiliale.Controls.Add(this.btnFilialeAuswahl);
			this.grpFiliale.Controls.Add(this.txtFilialeAuswahl);
			this.grpFiliale.Controls.Add(this.radFilialeAuswahl);
			this.grpFiliale.Controls.Add(this.radFilialeAlle);
			this.grpFiliale.Location = new System.Drawing.Point(16, 200);
			this.grpFiliale.Name = "grpFiliale";
			this.grpFiliale.Size = new System.Drawing.Size(392, 96);
			this.grpFiliale.TabIndex = 2;
			this.grpFiliale.TabStop = false;
			this.grpFiliale.Text = "&Filialauswahl";
			// 
			// btnFilialeAuswahl
			// 
			this.btnFilialeAuswahl.Location = new System.Drawing.Point(320, 48);
			this.btnFilialeAuswahl.Name = "btnFilialeAuswahl";
			this.btnFilialeAuswahl.Size = new System.Drawing.Size(24, 23);
			this.btnFilialeAuswahl.TabIndex = 3;
			this.btnFilialeAuswahl.Text = "...";
			this.btnFilialeAuswahl.Click += new System.EventHandler(this.btnFilialeAuswahl_Click);
			// 
			// txtFilialeAuswahl
			// 
			this.txtFilialeAuswahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtFilialeAuswahl.Location = new System.Drawing.Point(113, 48);
			this.txtFilialeAuswahl.Name = "txtFilialeAuswahl";
			this.txtFilialeAuswahl.ReadOnly = true;
			this.txtFilialeAuswahl.Size = new System.Drawing.Size(208, 23);
			this.txtFilialeAuswahl.TabIndex = 2;
			this.txtFilialeAuswahl.TabStop = false;
			this.txtFilialeAuswahl.Text = "";
			this.txtFilialeAuswahl.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// radFilialeAuswahl
			// 
			this.radFilialeAuswahl.Location = new System.Drawing.Point(20, 48);
			this.radFilialeAuswahl.Name = "radFilialeAuswahl";
			this.radFilialeAuswahl.Size = new System.Drawing.Size(72, 24);
			this.radFilialeAuswahl.TabIndex = 1;
			this.radFilialeAuswahl.Text = "Auswahl";
			this.radFilialeAuswahl.Click += new System.EventHandler(this.radFilialeAuswahl_Click);
			// 
			// radFilialeAlle
			// 
			this.radFilialeAlle.Location = new System.Drawing.Point(20, 24);
			this.radFilialeAlle.Name = "radFilialeAlle";
			this.radFilialeAlle.Size = new System.Drawing.Size(57, 20);
			this.radFilialeAlle.TabIndex = 0;
			this.radFilialeAlle.Text = "alle";
			this.radFilialeAlle.Click += new System.EventHandler(this.radFilialeAlle_Click);
			// 
			// grpKunde
			// 
			this.grpKunde.Controls.Add(this.lblKundenNrTxt);
			this.grpKunde.Controls.Add(this.lblKundenNameTxt);
			this.grpKunde.Controls.Add(this.lblKundenTelefonTxt);
			this.grpKunde.Controls.Add(this.lblKundenTelefon);
			this.grpKunde.Controls.Add(this.lblKundenName);
			this.grpKunde.Controls.Add(this.lblKundenNr);
			this.grpKunde.Controls.Add(this.btnKundenauswahl);
			this.grpKunde.Controls.Add(this.radKundeAlle);
			this.grpKunde.Controls.Add(this.radKundeAuswahl);
			this.grpKunde.Location = new System.Drawing.Point(16, 304);
			this.grpKunde.Name = "grpKunde";
			this.grpKunde.Size = new System.Drawing.Size(392, 128);
			this.grpKunde.TabIndex = 3;
			this.grpKunde.TabStop = false;
			this.grpKunde.Text = "Kundenauswahl";
			// 
			// lblKundenNrTxt
			// 
			this.lblKundenNrTxt.Location = new System.Drawing.Point(232, 24);
			this.lblKundenNrTxt.Name = "lblKundenNrTxt";
			this.lblKundenNrTxt.Size = new System.Drawing.Size(144, 23);
			this.lblKundenNrTxt.TabIndex = 3;
			this.lblKundenNrTxt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblKundenNameTxt
			// 
			this.lblKundenNameTxt.Location = new System.Drawing.Point(232, 48);
			this.lblKundenNameTxt.Name = "lblKundenNameTxt";
			this.lblKundenNameTxt.Size = new System.Drawing.Size(144, 23);
			this.lblKundenNameTxt.TabIndex = 5;
			this.lblKundenNameTxt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblKundenTelefonTxt
			// 
			this.lblKundenTelefonTxt.Location = new System.Drawing.Point(232, 72);
			this.lblKundenTelefonTxt.Name = "lblKundenTelefonTxt";
			this.lblKundenTelefonTxt.Size = new System.Drawing.Size(144, 23);
			this.lblKundenTelefonTxt.TabIndex = 7;
			this.lblKundenTelefonTxt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblKundenTelefon
			// 
			this.lblKundenTelefon.Location = new System.Drawing.Point(104, 72);
			this.lblKundenTelefon.Name = "lblKundenTelefon";
			this.lblKundenTelefon.Size = new System.Drawing.Size(128, 23);
			this.lblKundenTelefon.TabIndex = 6;
			this.lblKundenTelefon.Text = "Kundentelefonnummer:";
			this.lblKundenTelefon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblKundenName
			// 
			this.lblKundenName.Location = new System.Drawing.Point(104, 48);
			this.lblKundenName.Name = "lblKundenName";
			this.lblKundenName.Size = new System.Drawing.Size(88, 23);
			this.lblKundenName.TabIndex = 4;
			this.lblKundenName.Text = "Kundenname:";
			this.lblKundenName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblKundenNr
			// 
			this.lblKundenNr.Location = new System.Drawing.Point(104, 24);
			this.lblKundenNr.Name = "lblKundenNr";
			this.lblKundenNr.Size = new System.Drawing.Size(88, 23);
			this.lblKundenNr.TabIndex = 2;
			this.lblKundenNr.Text = "Kundennummer:";
			this.lblKundenNr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnKundenauswahl
			// 
			this.btnKundenauswahl.Location = new System.Drawing.Point(104, 96);
			this.btnKundenauswahl.Name = "btnKundenauswahl";
			this.btnKundenauswahl.Size = new System.Drawing.Size(272, 24);
			this.btnKundenauswahl.TabIndex = 8;
			this.btnKundenauswahl.Text = "Auswahl";
			this.btnKundenauswahl.Click += new System.EventHandler(this.btnKundenauswahl_Click);
			// 
			// radKundeAlle
			// 
			this.radKundeAlle.Location = new System.Drawing.Point(20, 24);
			this.radKundeAlle.Name = "radKundeAlle";
			this.radKundeAlle.Size = new System.Drawing.Size(57, 20);
			this.radKundeAlle.TabIndex = 0;
			this.radKundeAlle.Text = "alle";
			this.radKundeAlle.Click += new System.EventHandler(this.radKundeAlle_Click);
			// 
			// radKundeAuswahl
			// 
			this.radKundeAuswahl.Location = new System.Drawing.Point(20, 48);
			this.radKundeAuswahl.Name = "radKundeAuswahl";
			this.radKundeAuswahl.Size = new System.Drawing.Size(72, 24);
			this.radKundeAuswahl.TabIndex = 1;
			this.radKundeAuswahl.Text = "Auswahl";
			this.radKundeAuswahl.Click += new System.EventHandler(this.radKundeAuswahl_Click);
			// 
			// frmFilter
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnAbbrechen;
			this.ClientSize = new System.Drawing.Size(426, 496);
			this.Controls.Add(this.grpKunde);
			this.Controls.Add(this.grpFiliale);
			this.Controls.Add(this.grpZeitraum);
			this.Controls.Add(this.grpStatus);
			this.Controls.Add(this.btnAbbrechen);
			this.Controls.Add(this.btnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmFilter";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Filter";
			this.Load += new System.EventHandler(this.frmFilter_Load);
			this.grpStatus.ResumeLayout(false);
			this.grpZeitraum.ResumeLayout(false);
			this.grpFiliale.ResumeLayout(false);
			this.grpKunde.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion

		#region Public Properties 

		/// <summary>
		/// Auswahlfiltereinstellungen
		/// </summary>
		public AuswahlFilter filterData
		{
			// Assigning here replaces the whole filter object. getFilterData later writes the
			// dialog's values into whichever object is current.
			set {m_filterData = value;} 
			get {return m_filterData;}
		}

		#endregion

		#region Methoden

		/// <summary>
		/// Übernimmt die ausgewählten Einstellungen und schließt die Form
		/// </summary>
		/// <param name="sender">UltraButton</param>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Nothing happens if validation fails, and the form stays open with focus on the
			// offending control. getFilterData must run before schreibeINI, because schreibeINI
			// saves m_filterData rather than reading the controls.
			if (checkEingabe() == true)
			{
				this.DialogResult = DialogResult.OK;
				getFilterData();
				schreibeINI();
				this.Dispose();
			}
		}
		
		/// <summary>
		/// schließt die Form
		/// </summary>
		/// <param name="sender">UltraButton</param>
		private void btnAbbrechen_Click(object sender, System.EventArgs e)
		{
			
		}

		/// <summary>
		/// initialisiert die Form beim Laden
		/// </summary>
		/// <param name="sender">Form</param>
		private void frmFilter_Load(object sender, System.EventArgs e)
		{
			// The defaults go in first, so any setting that leseINI does not change keeps its
			// default state.
			initControls();
			leseINI();
		}

		/// <summary>
		/// initialisiert die Controls (Felder) des Formulars
		/// </summary>
		private void initControls()
		{
			this.chkStatusErledigt.Checked = true;
			this.chkStatusOffen.Checked = true;

			// Reads the clock once so all three date pickers start with the identical value.
			System.DateTime dtDatum = System.DateTime.Now;

			// Each "alle" choice starts with its dependent inputs disabled. The radio Click
			// handlers keep this in step when the user changes the mode.
			this.radAlleZeitraum.Checked = true;
			this.dtpVonZeitraum.Enabled = false;
			this.dtpBisZeitraum.Enabled = false;
			this.dtpSeitZeitraum.Enabled = false;
			this.dtpVonZeitraum.Value = dtDatum;
			this.dtpBisZeitraum.Value = dtDatum;
			this.dtpSeitZeitraum.Value = dtDatum;

			this.radFilialeAlle.Checked = true;
			this.txtFilialeAuswahl.Enabled = false;
            this.btnFilialeAuswahl.Enabled = false;

			this.radKundeAlle.Checked = true;
			this.btnKundenauswahl.Enabled = false;
			this.lblKundenNrTxt.Text = "";
			this.lblKundenNameTxt.Text = "";
			this.lblKundenTelefonTxt.Text = "";
		}

		/// <summary>
		/// liest die Einstellungen aus der HISAUSWAHL.INI
		/// </summary>
		private void leseINI()
		{
            // Builds the INI path the same way schreibeINI does, so settings are read from the
            // file they were saved to.
            HisUsr.USR_HisMandant.Exemplar().Init();
            string strIniName = (HisUsr.USR_HisMandant.Exemplar() as USR_User).GetPfad() + "HISAUSWAHL.INI"; 

			string strSektion;
			switch (m_iMode)
			{
				case (int)Modus.filter:
				{
					strSektion = "Filter";
					break;
				}
				case (int)Modus.druck:
				{
					strSektion = "DruckFilter";
					break;
				}
				default:
				{
					strSektion = "Filter";
					break;
				}
			}

			// Upper-casing makes "True", as written by bool.ToString in schreibeINI, match "TRUE".
			// Any other text unchecks the box.
			if (MiroRoNET.GetIni(strSektion, "StatusErledigt", "TRUE", strIniName).ToUpper() == "TRUE")
			{
				this.chkStatusErledigt.Checked = true;
			}
			else
			{
				this.chkStatusErledigt.Checked = false;
			}

			if (MiroRoNET.GetIni(strSektion, "StatusUnerledigt", "TRUE", strIniName).ToUpper() == "TRUE")
			{
				this.chkStatusOffen.Checked = true;
			}
			else
			{
				this.chkStatusOffen.Checked = false;
			}

			// Setting Checked in code does not raise the Click handlers, so each case enables its
			// own pickers. Unknown numbers such as 5 fall back to "alle". A non-numeric entry
			// makes Convert.ToInt32 throw.
			switch (Convert.ToInt32(MiroRoNET.GetIni(strSektion, "AuswahlZeitraum", "0", strIniName)))
			{
				case 0:
					this.radAlleZeitraum.Checked = true;
					break;
				case 1: 
					this.radVonZeitraum.Checked = true;
					this.dtpVonZeitraum.Enabled = true;
					this.dtpBisZeitraum.Enabled = true;
					break;
				case 2:
					this.radSeitZeitraum.Checked = true;
					this.dtpSeitZeitraum.Enabled = true;
					break;
				default:
					this.radAlleZeitraum.Checked = true;
					break;
			}
			// schreibeINI writes dates with ToShortDateString, and they are parsed back with
			// DateTime.Parse, both in the current culture. A missing key yields today's date.
			this.dtpVonZeitraum.Value = DateTime.Parse(MiroRoNET.GetIni(strSektion, "AuswahlZeitraumVonDatum", DateTime.Now.ToShortDateString(), strIniName));
			this.dtpBisZeitraum.Value = DateTime.Parse(MiroRoNET.GetIni(strSektion, "AuswahlZeitraumBisDatum", DateTime.Now.ToShortDateString(), strIniName));
			this.dtpSeitZeitraum.Value = DateTime.Parse(MiroRoNET.GetIni(strSektion, "AuswahlZeitraumSeitDatum", DateTime.Now.ToShortDateString(), strIniName));

			switch (Convert.ToInt32(MiroRoNET.GetIni(strSektion, "AuswahlFiliale", "0", strIniName)))
			{
				case 0:
					this.radFilialeAlle.Checked = true;
					break;
				case 1:
					this.radFilialeAuswahl.Checked = true;
					this.txtFilialeAuswahl.Enabled = true;
					this.btnFilialeAuswahl.Enabled = true;
					break;
				default:
					this.radFilialeAlle.Checked = true;
					break;
			}
			// The branch text is loaded whatever the mode. Under "alle", a saved list such as "01
			// 03 " stays visible but disabled.
			this.txtFilialeAuswahl.Text = MiroRoNET.GetIni(strSektion, "AuswahlFilialenCol", "", strIniName);

			switch (Convert.ToInt32(MiroRoNET.GetIni(strSektion, "AuswahlKunde", "0", strIniName)))
			{
				case 0:
					this.radKundeAlle.Checked = true;
					break;
				case 1:
					this.radKundeAuswahl.Checked = true;
					this.btnKundenauswahl.Enabled = true;
					break;
				default:
					this.radKundeAlle.Checked = true;
					break;
			}

			// The saved number is looked up again. If it is blank or unknown, KundenDatenHolen
			// fails and all three labels are cleared.
			string strKundNr = MiroRoNET.GetIni(strSektion, "AuswahlKundenNr", "", strIniName);
			string strKundName = string.Empty;
			string strKundTelefon = string.Empty;

			if (this.KundenDatenHolen(ref strKundNr, ref strKundName, ref strKundTelefon) == true)
			{
				lblKundenNameTxt.Text = strKundName;
				lblKundenNrTxt.Text = strKundNr;
				lblKundenTelefonTxt.Text = strKundTelefon;
			}
			else
			{
				lblKundenNameTxt.Text = string.Empty;
				lblKundenNrTxt.Text = string.Empty;
				lblKundenTelefonTxt.Text = string.Empty;
			}
		}

		/// <summary>
		/// Schreibt die Filtereinstellungen in die HISAUSWAHL.INI
		/// </summary>
		private void schreibeINI()
		{
            HisUsr.USR_HisMandant.Exemplar().Init();
            string strIniName = (HisUsr.USR_HisMandant.Exemplar() as USR_User).GetPfad() + "HISAUSWAHL.INI";
		
			string strSektion;
			switch (m_iMode)
			{
				case (int)Modus.filter:
				{
					strSektion = "Filter";
					break;
				}
				case (int)Modus.druck:
				{
					strSektion = "DruckFilter";
					break;
				}
				default:
				{
					strSektion = "Filter";
					break;
				}
			}

			// bool.ToString writes "True" or "False", which leseINI accepts regardless of case.
			MiroRoNET.SetIni(m_filterData.bErledigt.ToString(), strSektion, "StatusErledigt", strIniName);
			MiroRoNET.SetIni(m_filterData.bUnerledigt.ToString(), strSektion, "StatusUnerledigt", strIniName);
			MiroRoNET.SetIni(m_filterData.iAuswahlZeitraum.ToString(), strSektion, "AuswahlZeitraum", strIniName);
			MiroRoNET.SetIni(m_filterData.dtZRVon.ToShortDateString(), strSektion, "AuswahlZeitraumVonDatum", strIniName);
			MiroRoNET.SetIni(m_filterData.dtZRBis.ToShortDateString(), strSektion, "AuswahlZeitraumBisDatum", strIniName);
			MiroRoNET.SetIni(m_filterData.dtZRSeit.ToShortDateString(), strSektion, "AuswahlZeitraumSeitDatum", strIniName);
			MiroRoNET.SetIni(m_filterData.iAuswahlFiliale.ToString(), strSektion, "AuswahlFiliale", strIniName);
			// Stored as one space-separated line, so leseINI can put it straight back into the
			// text box.
			MiroRoNET.SetIni(colToStr(m_filterData.strcFilialen), strSektion, "AuswahlFilialenCol", strIniName);
			MiroRoNET.SetIni(m_filterData.iAuswahlKunde.ToString(), strSektion, "AuswahlKunde", strIniName);

			// getFilterData always sets this to "" or a six-digit number, so after OK the key is
			// written every time.
			if (this.m_filterData.strKundenNr != null)
			{
				MiroRoNET.SetIni(m_filterData.strKundenNr.ToString(), strSektion, "AuswahlKundenNr", strIniName);
			}
		}

		/// <summary>
		/// Auswahlfilter als String darstellen
		/// </summary>
		/// <param name="strcol">Liste der Filialen</param>
		/// <returns>durch Leerzeichen getrennte Einträge</returns>
		private string colToStr(AI_StringCol strcol)
		{
			// Appends a space after every entry, so ["01","03"] becomes "01 03 " and an empty
			// collection becomes "".
			StringBuilder objTmp = new StringBuilder();
			for (int i = 0; i <strcol.Count; i++)
			{
				objTmp.AppendFormat("{0} ", strcol[i]);
			}
			return objTmp.ToString();
		}

		/// <summary>
		/// ließt die ausgewählten Filterdaten aus den Controls (Feldern) des 
		/// Formulars
		/// </summary>
		private void getFilterData()
		{
			// Statusfilter
			this.m_filterData.bErledigt = this.chkStatusErledigt.Checked;
			this.m_filterData.bUnerledigt = this.chkStatusOffen.Checked;

			// Zeitraumfilter
			if (this.radAlleZeitraum.Checked == true)
			{
				// These codes 0, 1 and 2 match the cases read in leseINI. If no time radio is
				// checked, the previous value stays.
				this.m_filterData.iAuswahlZeitraum = 0;
			}
			else if (this.radVonZeitraum.Checked == true)
			{
				this.m_filterData.iAuswahlZeitraum = 1;
			}
			else if (this.radSeitZeitraum.Checked == true)
			{
				this.m_filterData.iAuswahlZeitraum = 2;
			}
			
			// All three dates are copied whatever the mode, so the INI keeps the unused ones for
			// the next time the dialog opens.
			this.m_filterData.dtZRVon = this.dtpVonZeitraum.Value;
			this.m_filterData.dtZRBis = this.dtpBisZeitraum.Value;
			this.m_filterData.dtZRSeit = this.dtpSeitZeitraum.Value;

			// Filialfilter
			if (this.radFilialeAlle.Checked == true)
			{
				// 0 means all branches and 1 means the listed ones, matching leseINI.
				this.m_filterData.iAuswahlFiliale = 0;
			}
			else
			{
				this.m_filterData.iAuswahlFiliale = 1;
			}

			// The text is parsed even under "alle", so a stored branch list survives switching
			// modes.
			this.m_filterData.strcFilialen = this.addStringCol(this.txtFilialeAuswahl.Text);

			// Kundenfilter
			if (this.radKundeAlle.Checked == true)
			{
				this.m_filterData.iAuswahlKunde = 0;
			}
			else
			{
				this.m_filterData.iAuswahlKunde = 1;
			}

			if (this.lblKundenNrTxt.Text.Trim().Length > 0)
			{
				// D06 pads to six digits, so "42" becomes "000042". Text that is not a number
				// would make Convert.ToInt32 throw.
				this.m_filterData.strKundenNr = string.Format("{0:D06}", Convert.ToInt32(this.lblKundenNrTxt.Text));
			}
			else
			{
				this.m_filterData.strKundenNr = "";
			}
		}

		/// <summary>
		/// prüft ob die Eingaben auch so in Ordnung sind
		/// </summary>
		/// <returns>true falls die Eingaben OK sind, ansonst false</returns>
		private bool checkEingabe()
		{
			// The checks run in order. The first one that fails shows its message, focuses the
			// related control and returns false, so OK leaves the dialog open.
			if (this.chkStatusErledigt.Checked == false && this.chkStatusOffen.Checked == false)
			{
				MessageBox.Show(DBCode.DBGetText(116, 1, 3), DBCode.DBGetText(116, 1, 1), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
				this.chkStatusOffen.Focus();
				return false;
			}

			if (this.radKundeAuswahl.Checked == true && this.lblKundenNrTxt.Text.Trim().Length == 0)
			{
				MessageBox.Show(DBCode.DBGetText(116, 1, 2), DBCode.DBGetText(116, 1, 1), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
				this.btnKundenauswahl.Focus();
				return false;
			}

			// Only applies in von/bis mode. Equal dates pass; only an end date before the start
			// date is rejected.
			if (this.radVonZeitraum.Checked == true && this.dtpBisZeitraum.Value < this.dtpVonZeitraum.Value)
			{
				MessageBox.Show(DBCode.DBGetText(116, 1, 4), DBCode.DBGetText(116, 1, 1), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
				this.dtpBisZeitraum.Focus();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Trennt den Text in der Form:  ABCD EFGH am Leerzeichen und gibt
		/// die Teile als Elemente einer Collection zurück.
		/// </summary>
		/// <param name="strText">Zeile die man auseinanderpflücken will.</param>
		private AI_StringCol addStringCol(string strText)
		{
			// Splits on single spaces after trimming. For example, "01 03 " trims to "01 03" and
			// gives two entries, "01" and "03".
			AI_StringCol strcol = new AI_StringCol();
			strcol.Clear();
			
			char [] arrcTrennChar = " ".ToCharArray();	// Trennzeichen 
			string [] arrstrErgebnis = null;
			// Empty text skips the split and returns an empty collection.
			if (strText != String.Empty)
			{
				arrstrErgebnis = strText.Trim().Split(arrcTrennChar);
				for (int i = 0; i <arrstrErgebnis.Length; i++)
				{
					strcol.Add(arrstrErgebnis[i]);
				}
			}
			return strcol;
		}

		/// <summary>
		/// Filialauswahl
		/// </summary>
		/// <param name="strAuswahl">bisherige und neue Auswahl, durch Leerzeichen getrennt</param>
		/// <returns>true falls eine Auswahl getroffen wurde</returns>
		private bool Filialauswahl(ref string strAuswahl)
		{
			// Fills a table for the selection dialog with one row per branch in display order:
			// column 0 holds the row index, column 1 the branch number and column 2 its short
			// name.
			AI_Filiale [] arrobjFiliale;
			StringBuilder strbTmp = new StringBuilder();

			char [] arrcTrennChar = " ".ToCharArray();
			string [] arrstrSelf = null;
			if (strAuswahl != String.Empty)
			{
				arrstrSelf = strAuswahl.Trim().Split(arrcTrennChar);
			}

			arrobjFiliale = AI_Filiale.getObjList(AI_Filiale.SortModus.sort_anzeige);
			if (arrobjFiliale != null)
			{
				int iAnz = arrobjFiliale.Length;
				string [,] arrstrDaten = new string[iAnz, 3];
				string [] arrstrHead = {	"Nr",
											"Beschreibung"};

				int i = 0;
				for (i = 0; i <iAnz; i++)
				{
					arrstrDaten[i, 0] = i.ToString();
					arrstrDaten[i, 1] = arrobjFiliale[i].getNummer();
					arrstrDaten[i, 2] = arrobjFiliale[i].getKurz();
				}
			
				// On confirmation, the chosen entries are joined with trailing spaces, in the same
				// format colToStr writes. If the branch list is null or the dialog is cancelled,
				// strAuswahl is left unchanged and false is returned.
				if (AI_Selektiere.SelektiereObj(out arrstrSelf, arrstrDaten, "Filialauswahl", arrstrHead, false, 1, 1, this) == true)
				{
					for (i = 0; i < arrstrSelf.Length; i++)
					{
						strbTmp.AppendFormat("{0} ", arrstrSelf[i]);
					}

					strAuswahl = strbTmp.ToString();
					return true;
				}
			}
			return false;
		}

		#region Events

		/// <summary>
		/// Ruft die Filialauswahl auf
		/// </summary>
		/// <param name="sender">Button</param>
		private void btnFilialeAuswahl_Click(object sender, System.EventArgs e)
		{
			// The text box changes only when a selection is confirmed. Focus then moves past the
			// browse button.
			string strFilialen = this.txtFilialeAuswahl.Text;
			if (this.Filialauswahl(ref strFilialen) == true)
			{
				this.txtFilialeAuswahl.Text = strFilialen;
				base.SelectNextControl(this.btnFilialeAuswahl, true, true, true, true);
			}
		}

		/// <summary>
		/// setzt die Controls für den Zeitraum in den richtigen Modus (alle)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radAlleZeitraum_Click(object sender, System.EventArgs e)
		{
			// Only the pickers that belong to the chosen mode are enabled, the same states leseINI
			// sets when loading.
			this.dtpVonZeitraum.Enabled = false;
			this.dtpBisZeitraum.Enabled = false;
			this.dtpSeitZeitraum.Enabled = false;
		}

		/// <summary>
		/// setzt die Controls für den Zeitraum in den richtigen Modus (vom ... bis)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radVonZeitraum_Click(object sender, System.EventArgs e)
		{
			this.dtpVonZeitraum.Enabled = true;
			this.dtpBisZeitraum.Enabled = true;
			this.dtpSeitZeitraum.Enabled = false;
		}

		/// <summary>
		/// setzt die Controls für den Zeitraum in den richtigen Modus (seit)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radSeitZeitraum_Click(object sender, System.EventArgs e)
		{
			this.dtpVonZeitraum.Enabled = false;
			this.dtpBisZeitraum.Enabled = false;
			this.dtpSeitZeitraum.Enabled = true;
		}

		/// <summary>
		/// setzt die Controls für die Filiale in den richtigen Modus (alle Filialen)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radFilialeAlle_Click(object sender, System.EventArgs e)
		{
			// Disables the branch list text box and its browse button under "alle".
			this.txtFilialeAuswahl.Enabled = false;
			this.btnFilialeAuswahl.Enabled = false;
		}

		/// <summary>
		/// setzt die Controls für die Filiale in den richtigen Modus (Auswahl)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radFilialeAuswahl_Click(object sender, System.EventArgs e)
		{
			this.txtFilialeAuswahl.Enabled = true;
			this.btnFilialeAuswahl.Enabled = true;
		}

		/// <summary>
		/// setzt die Controls für den Kunden in den richtigen Modus (alle Kunden)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radKundeAlle_Click(object sender, System.EventArgs e)
		{
			// Clearing the number label makes getFilterData store an empty customer number. The
			// name label shows "<alle>" instead of staying blank.
			this.btnKundenauswahl.Enabled = false;
			this.lblKundenNameTxt.Text = "<alle>";
			this.lblKundenNrTxt.Text = "";
			this.lblKundenTelefonTxt.Text = "";
		}

		/// <summary>
		/// setzt die Controls für den Kunden in den richtigen Modus (Auswahl)
		/// </summary>
		/// <param name="sender">RadioButton</param>
		private void radKundeAuswahl_Click(object sender, System.EventArgs e)
		{
			// Enables only the selection button. The labels keep any customer chosen before.
			this.btnKundenauswahl.Enabled = true;
		}

		/// <summary>
		/// ruft die Kundenauswahl auf
		/// </summary>
		/// <param name="sender">UltraButton</param>
		private void btnKundenauswahl_Click(object sender, System.EventArgs e)
		{
			this.KundenAuswahl();
		}

		/// <summary>
		/// Auswahl des Kunden 
		/// </summary>
		private void KundenAuswahl()
		{
			string strKundNr;
			string strKundName = string.Empty;
			string strKundTelefon = string.Empty;

			if (lblKundenNrTxt.Text.Trim().Length > 0)
			{
				strKundNr = string.Format("{0:D06}", Convert.ToInt32(lblKundenNrTxt.Text));
			}
			else
			{
				strKundNr = "";
			}

			// On confirmation, an empty number clears the labels, while a found customer fills
			// them. A cancelled dialog leaves the labels as they were. Focus moves on in every
			// case.
			if (AI_Selektiere.SelektiereKunde(out strKundNr, m_strMandant, false, 1, this) == true)
			{
				if (strKundNr != String.Empty)
				{
					if (this.KundenDatenHolen(ref strKundNr, ref strKundName, ref strKundTelefon) == true)
					{
						this.lblKundenNameTxt.Text = strKundName;
						this.lblKundenNrTxt.Text = strKundNr;
						this.lblKundenTelefonTxt.Text = strKundTelefon;
					}
				}
				else
				{
					this.lblKundenNrTxt.Text = "";
					this.lblKundenNameTxt.Text = "";
					this.lblKundenTelefonTxt.Text = "";
				}
			}
			base.SelectNextControl(this.btnKundenauswahl, true, true, true, true);
		}

		/// <summary>
		/// Kundendaten holen
		/// </summary>
		/// <param name="strKundNr">Kundennummer, wird sechsstellig formatiert</param>
		/// <param name="strKundName">Kundenname</param>
		/// <param name="strKundTelefon">Kundentelefonnummer</param>
		/// <returns>true falls der Kunde gefunden wurde</returns>
		private bool KundenDatenHolen(ref string strKundNr, ref string strKundName, ref string strKundTelefon)
		{
			// Name and phone are cleared first, and a lookup happens only for a non-blank number.
			// The phone output stays empty on every path.
			AI_Kunde objKunde;
			strKundName = string.Empty;
			strKundTelefon = string.Empty;

			if (strKundNr.Trim().Length > 0)
			{
				objKunde = AI_Kunde.getObject(strKundNr, m_strMandant);
				if (objKunde.istGueltig())
				{
					if (strKundNr.Trim().Length > 0)
					{
						// Builds the name as Name2 then Name1, trimmed. For example, "X " and " Y"
						// give "X, Y". The number is then padded the same way as in getFilterData.
						strKundName = objKunde.getName2().Trim() + ", " + objKunde.getName1().Trim();
						strKundNr = string.Format("{0:D06}", Convert.ToInt32(strKundNr));
						strKundTelefon = string.Empty;

						return true;
					}
				}
			}

			// Reached for a blank number or an invalid customer. The caller then receives an empty
			// number along with the empty name and phone.
			strKundNr = string.Empty;
			return false;
		}
		#endregion
		#endregion
	}
}
