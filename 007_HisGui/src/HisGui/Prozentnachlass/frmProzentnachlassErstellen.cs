/*
 * Windows Forms dialog that creates percentage-discount coupons for one action ID and can print or
 * reprint the coupons of an action. The constructor reserves the next action ID from the shared
 * AI_ProzNachlass model. Load fills the controls either with a fixed, locked preset or from the
 * Prozentnachlass section of HISGUT.INI. The user picks customers and one staff member through
 * selection dialogs. OK then runs ValidiereDaten and schreibeDaten, which expands the chosen
 * percentages into an array, asks for confirmation and hands everything to schreibeKunden; only
 * after that is the control state saved back to the INI file. druckeAktion copies the stored rows
 * of an action into a temporary AUSW001 table, adding names and a check-digit barcode, and passes
 * it to the ProzentCoupon report; both list boxes hold rows of the form number, tab, name.
 */
using System;
using System.Drawing;
using System.Data;
using System.Collections;

using System.Windows.Forms;
using HISForm;

namespace HisGui.Prozentnachlass
{
	/// <summary>
	/// Each instance works on the single action ID reserved in its constructor; printing or
	/// reprinting can target any action ID passed in.
	/// </summary>
	public class frmProzentnachlassErstellen : HISForm.AI_Form
	{
		/// <summary>
		/// Mandant handed to every model, selection and INI-independent lookup call, and used as
		/// the prefix of the PROZGUTK seek key when printing.
		/// </summary>
		private string m_strMandant;
		/// <summary>
		/// Action ID reserved by the constructor; it is appended to the window title, written with
		/// the coupons and offered for printing after a successful write.
		/// </summary>
		private string m_strIDAktion;
		/// <summary>
		/// Model object that both reserves the action ID and writes the coupons; it is released in
		/// the finalizer.
		/// </summary>
		private MiroRo.ProzNachlass.AI_ProzNachlass m_ProzNachlass;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private Infragistics.Win.UltraWinEditors.UltraTextEditor txtAktion;
		private Infragistics.Win.Misc.UltraLabel lblAktion;
		private System.Windows.Forms.TabControl tabControlProz;
		private System.Windows.Forms.TabPage tabPageEinzel;
		private System.Windows.Forms.Label lblProz;
		private System.Windows.Forms.TabPage tabPageSet;
		private Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMenge5;
		private System.Windows.Forms.Label lblProz5;
		private System.Windows.Forms.Label lblMenge5;
		private Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMenge4;
		private System.Windows.Forms.Label lblProz4;
		private System.Windows.Forms.Label lblMenge4;
		private Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMenge3;
		private System.Windows.Forms.Label lblProz3;
		private System.Windows.Forms.Label lblMenge3;
		private System.Windows.Forms.Label lblProz2;
		private System.Windows.Forms.Label lblMenge2;
		private Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMenge1;
		private System.Windows.Forms.Label lblProz1;
		private System.Windows.Forms.Label lblMenge1;
		internal System.Windows.Forms.Button btnKunde;
		private Infragistics.Win.Misc.UltraLabel lblKunde;
		private Infragistics.Win.Misc.UltraLabel lblPersonal;
		internal System.Windows.Forms.Button btnPersonal;
		internal System.Windows.Forms.GroupBox grpGueltigkeitsdauer;
		internal System.Windows.Forms.Label lblGueltigBis;
		internal System.Windows.Forms.Label lblGueltigAb;
		internal System.Windows.Forms.DateTimePicker dtpGueltigBis;
		internal System.Windows.Forms.DateTimePicker dtpGueltigAb;
		private System.Windows.Forms.CheckBox cbMehrfach;
		private System.Windows.Forms.CheckBox cbEinzelposition;
		private System.Windows.Forms.CheckBox cbRedHIS;
		private System.Windows.Forms.CheckBox cbRedKasse;
		private System.Windows.Forms.Label lblMinUmsatz;
		private System.Windows.Forms.Label lblMaxUmsatz;
		private System.Windows.Forms.ComboBox comboBoxReduzierungNurAuf;
		private Infragistics.Win.Misc.UltraLabel lblReduzierungNurAuf;
		private Infragistics.Win.Misc.UltraLabel lblReduzierungsgrund;
		private System.Windows.Forms.ComboBox comboBoxReduzierungsgrund;
		internal Infragistics.Win.Misc.UltraButton btnAbbrechen;
		internal Infragistics.Win.Misc.UltraButton btnOK;
		internal System.Windows.Forms.GroupBox grpParameter;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMaxUmsatz;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMinUmsatz;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz1;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz3;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz2;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz5;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneProz4;
		internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneMenge2;
		/// <summary>
		/// One row per chosen customer as "number\tname"; every reader takes the text before the
		/// first tab as the customer number.
		/// </summary>
		private System.Windows.Forms.ListBox lbKunde;
		/// <summary>
		/// Holds at most one "number\tname" row, because each staff selection clears the list
		/// before adding.
		/// </summary>
		private System.Windows.Forms.ListBox lbPersonal;
		internal Infragistics.Win.Misc.UltraButton btnNachdrucken;

		public frmProzentnachlassErstellen(string strMandant)
		{
			m_strMandant = strMandant;
			m_ProzNachlass = new MiroRo.ProzNachlass.AI_ProzNachlass();
			// The ID is reserved before the controls exist, so Load can already show it in the
			// title; the same "000" argument goes to schreibeKunden later.
			m_ProzNachlass.HoleNaechsteAktionsID(m_strMandant, "000", out m_strIDAktion);
			InitializeComponent();
		}

		/// <summary>
		/// Releases the model when the form is collected, through a cast to MiroRo.AI_Modell;
		/// Dispose below handles only the designer components.
		/// </summary>
		~frmProzentnachlassErstellen()
		{
			if (m_ProzNachlass != null)
			{
				((MiroRo.AI_Modell)m_ProzNachlass).Dispose();
			}
		}

		/// <summary>
		/// Sets defaults, then either applies the preset or restores the last saved state, and
		/// finally prepares the action text field and the title.
		/// </summary>
		private void frmProzentnachlassErstellen_Load(object sender, System.EventArgs e)
		{
			System.DateTime dtmHeute;
			System.DateTime dtmGueltigAb;
			System.DateTime dtmGueltigBis;

			int iTag, iMonat, iJahr;

			dtmHeute = DateTime.Now;//Systemdatum
			// Default range is 1 January to 31 December of the current year. From July on, both
			// ends move to the next year: opened in August of year Y, the range becomes 1.1. to
			// 31.12. of Y+1; opened in March, it stays in Y.
			iTag = 1; iMonat = 1; iJahr = dtmHeute.Year;
			int iTagb = 31; int iMonatb = 12; int iJahrb = dtmHeute.Year;
			if (dtmHeute.Month > 6)
			{
				iJahr = iJahrb = dtmHeute.Year+1;
			}
			
			dtmGueltigAb = new DateTime(iJahr, iMonat, iTag);
			dtmGueltigBis = new DateTime(iJahrb, iMonatb, iTagb);

			dtpGueltigAb.Value = dtmGueltigAb;
			dtpGueltigBis.Value = dtmGueltigBis;
			// The pickers only get prefilled here; unchecked pickers send an empty date to
			// schreibeKunden and skip the date checks.
			this.dtpGueltigAb.Checked = false;
			this.dtpGueltigBis.Checked = false;
			// In this mode the form uses a fixed set and locks the options; leseINI is not called,
			// so saved INI values are ignored.
			if (MiroRo.Misc.AI_Einstellungen.WelroZo)
			{
				this.cbMehrfach.Checked = false;
				this.cbEinzelposition.Checked = true;
				this.comboBoxReduzierungNurAuf.SelectedIndex = 0;
				this.comboBoxReduzierungsgrund.SelectedIndex = 0;
				this.tabControlProz.SelectedIndex = 1;
				this.dtpGueltigAb.Checked = true;
				this.dtpGueltigBis.Checked = true;
				this.cbRedHIS.Checked = true;
				this.cbRedKasse.Checked = true;
				// Set tab preset: 2 coupons at 50 %, 6 at 20 % and 20 at 10 %, which schreibeDaten
				// expands into 28 values per customer.
				this.uneMenge1.Value = 2; this.uneProz1.Value = 50d;
				this.uneMenge2.Value = 6; this.uneProz2.Value = 20d;
				this.uneMenge3.Value = 20; this.uneProz3.Value = 10d;

				// The combo boxes are locked after their index is set to 0, so the user cannot
				// change these options in this mode.
				this.cbMehrfach.Enabled = false;
				this.cbEinzelposition.Enabled = false;
				this.comboBoxReduzierungNurAuf.Enabled = false;
				this.comboBoxReduzierungsgrund.Enabled = false;
				this.lblReduzierungNurAuf.Enabled = false;
			}
			else
			{
				// Overrides the date defaults above with the saved dates and checked states, and
				// throws if a saved value cannot be converted.
				leseINI();
			}
			// Clears the designer's sample text, so each new action starts with an empty action
			// text.
			this.txtAktion.Value = "";
			this.txtAktion.Select();
			this.txtAktion.SelectAll();
			// The designer title ends with "Aktions-ID ", so the reserved ID completes it.
			this.Text = this.Text+this.m_strIDAktion;
		}

		private void btnKunde_Click(object sender, System.EventArgs e)
		{
			string[] strKunden = new string[this.lbKunde.Items.Count];
			string[] strKundNamen = new string[this.lbKunde.Items.Count];
			int i=0;

			this.lbKunde.Items.CopyTo(strKunden, 0);
			string[] zuAufZeilen = null;

			// geht alle Zeilen in der Liste durch und speichert die Kundennummern in ein extra Array
			foreach(string zu in strKunden)
			{
				if (zu.Length>0)
				{
					zuAufZeilen = zu.Split('\t');
					if (zuAufZeilen.Length>1)
					{
						strKundNamen[i++] = zuAufZeilen[0];
					}
				}
			}

			// The selection dialog is opened with true and returns the chosen customer numbers
			// through the out array. On success the list is rebuilt from scratch, so earlier rows
			// are dropped.
			if (HisGui.AI_Selektiere.SelektiereKunde(out strKundNamen, m_strMandant, true))
			{
				int iDSGVO = 0;

				lbKunde.Items.Clear();
				foreach (string strKundnNummer in strKundNamen)
				{
					// Empty numbers from the selection are skipped without a row and without
					// counting.
					if (strKundnNummer!=String.Empty)
					{
						// Any exception during the consent check or name lookup is swallowed, so
						// that customer gets no row and is not counted in iDSGVO either.
						try 
						{
							// DSGVO
							if (DSGVO_DatenverarbeitungOK(strKundnNummer))
								lbKunde.Items.Add(String.Format("{0}\t{1}", strKundnNummer, getKundName(strKundnNummer)));
							else
								iDSGVO++;
						}
						catch
						{}
					}
				}

				// Only customers refused by DSGVO_DatenverarbeitungOK are counted; the user learns
				// how many were left out.
				if (iDSGVO > 0)
				{
					System.Windows.Forms.MessageBox.Show(String.Format("Es wurden {0} Kunden aus der Auswahl ausgeschlossen, da diese den Status \"Vergessen\" haben oder die Verarbeitung Ihrer Daten untersagt haben!", iDSGVO), "ACHTUNG");
				}

				// Moves focus to the next control in tab order after the button, wrapping and
				// including nested controls.
				this.SelectNextControl(this.btnKunde, true, true, true, true);
			}
		}

		/// <summary>
		/// Returns true only if the customer is valid, not flagged as forgotten and has no refusing
		/// consent entry. A customer with no consent entries passes once the first two checks are
		/// met.
		/// </summary>
		bool DSGVO_DatenverarbeitungOK(string strKundNr)
		{
			bool bRetVal = true;

			// Loads the customer for this mandant; the using block disposes the object on every
			// path, including the early failures below.
			using (MiroRo.Kunden.AI_Kunde kunde = MiroRo.Kunden.AI_Kunde.getObject(strKundNr, m_strMandant))
			{
				bRetVal = kunde.istGueltig();

				if (bRetVal)
				{
					string strVergessen = kunde.getVergessen();
					// Any of J, Y, T or 1 marks the customer as forgotten; every other value,
					// including empty, passes.
					bRetVal = (strVergessen != "J" && strVergessen != "Y" && strVergessen != "T" && strVergessen != "1");
				}

				if (bRetVal)
				{
					// Consent entries are checked in order; the first N, F or 0 fails the check
					// and the loop stops there.
					MiroRo.Kunden.AI_Kunde.STRUCT_DSGVO[] structDSGVO = kunde.getDSGVOData();
					for (int i = 0; i < structDSGVO.Length; i++)
					{
						string strZugestimmt = structDSGVO[i].strZugestimmt;
						bRetVal = (strZugestimmt != "N" && strZugestimmt != "F" && strZugestimmt != "0");
						if (!bRetVal) break;
					}
				}
			}

			return bRetVal;
		}

		/// <summary>
		/// Returns "surname, first name" from getName2 and getName1, both trimmed. If the customer
		/// is not found, or both names are empty, it returns an empty string. With getName1 "A" and
		/// getName2 "B" the result is "B, A"; with only getName2 "B" it is "B, ".
		/// </summary>
		private string getKundName(string strKundNr)
		{
			string strVorname = "";
			string strNachname = "";
			MiroRo.Kunden.AI_Kunde kunde;
            // This lookup passes only the number, without the mandant used by
            // DSGVO_DatenverarbeitungOK.
            using (kunde = MiroRo.Kunden.AI_Kunde.getObject(strKundNr))
			{
                if (kunde == null)
                {
                    return string.Empty;
                }
                strVorname = kunde.getName1().Trim();
                strNachname = kunde.getName2().Trim();
                if (strVorname.Length < 1 && strNachname.Length < 1)
                {
                    return string.Empty;
                }
			}

            return string.Format("{0}, {1}", strNachname, strVorname);
		}

		/// <summary>
		/// Same lookup as above, but the trimmed parts also come back through the outs. The outs
		/// stay empty when the customer is not found, and druckeAktion reads the outs rather than
		/// the return value.
		/// </summary>
		private string getKundName(string strKundNr, out string strNachname, out string strVorname)
		{
			strVorname = "";
			strNachname = "";
			MiroRo.Kunden.AI_Kunde kunde;
			using (kunde = MiroRo.Kunden.AI_Kunde.getObject(strKundNr))
			{
				if (kunde == null)
				{
					return string.Empty;
				}
				strVorname = kunde.getName1().Trim();
				strNachname = kunde.getName2().Trim();
				if (strVorname.Length < 1 && strNachname.Length < 1)
				{
					return string.Empty;
				}
			}

			return string.Format("{0}, {1}", strNachname, strVorname);
		}

		/// <summary>
		/// Staff counterpart of getKundName, returning "surname, first name" from getNachname and
		/// getVorname, or an empty string when the staff member is not found or has no names.
		/// </summary>
		private string getPersonalName(string strPersNr)
		{
			string strVorname = "";
			string strNachname = "";
			MiroRo.Basisdaten.AI_Personal personal;
			using (personal = MiroRo.Basisdaten.AI_Personal.getObject(strPersNr))
			{
				if (personal == null)
				{
					return string.Empty;
				}
				strVorname = personal.getVorname().Trim();
				strNachname = personal.getNachname().Trim();
				if (strVorname.Length < 1 && strNachname.Length < 1)
				{
					return string.Empty;
				}
			}

			return string.Format("{0}, {1}", strNachname, strVorname);
		}

		/// <summary>
		/// Staff counterpart of the out overload of getKundName; druckeAktion uses the outs for
		/// PERSNNAME and PERSVNAME.
		/// </summary>
		private string getPersonalName(string strPersNr, out string strNachname, out string strVorname)
		{
			strVorname = "";
			strNachname = "";
			MiroRo.Basisdaten.AI_Personal personal;
			using (personal = MiroRo.Basisdaten.AI_Personal.getObject(strPersNr))
			{
				if (personal == null)
				{
					return string.Empty;
				}
				strVorname = personal.getVorname().Trim();
				strNachname = personal.getNachname().Trim();
				if (strVorname.Length < 1 && strNachname.Length < 1)
				{
					return string.Empty;
				}
			}

			return string.Format("{0}, {1}", strNachname, strVorname);
		}

		/// <summary>
		/// Lets the user choose exactly one staff member and shows them as a single "number\tname"
		/// row.
		/// </summary>
		private void btnPersonal_Click(object sender, System.EventArgs e)
		{
			string strPersonalnummer = "";
			string[] personal = new string[this.lbPersonal.Items.Count];
			string[] personalName = new string[this.lbPersonal.Items.Count];

			this.lbPersonal.Items.CopyTo(personal, 0);
			string[] zuAufZeilen                   = null;
			
			foreach(string zu in personal)
			{
				if (zu.Length>0)
				{
					zuAufZeilen = zu.Split('\t');
					if (zuAufZeilen.Length>1)
					{
						strPersonalnummer = zuAufZeilen[0];
					}
				}
			}

			// The dialog is opened with false and returns one number. On success the list is
			// cleared first, so there is never more than one row.
			if (HisGui.AI_Selektiere.SelektierePersonal(out strPersonalnummer, m_strMandant, false))
			{
				lbPersonal.Items.Clear();
				// An empty number leaves the list empty, which makes ValidiereDaten refuse to
				// continue.
				if (strPersonalnummer!=String.Empty)
				{
					try 
					{
						// A failing name lookup is swallowed and leaves the list empty as well.
						lbPersonal.Items.Add(String.Format("{0}\t{1}", strPersonalnummer, getPersonalName(strPersonalnummer)));
					}
					catch
					{}
				}
				this.SelectNextControl(this.btnPersonal, true, true, true, true);
			}
		}

		/// <summary>
		/// Restores the dialog state from the Prozentnachlass section of HISGUT.INI in the user
		/// path; missing keys fall back to today, false or 0.
		/// </summary>
		private void leseINI()
		{
			// The mandant singleton is initialised before GetPfad is read, so the INI path is
			// resolved against the current user.
			HisUsr.USR_HisMandant.Exemplar().Init();
			string strIniDatei = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad()+"HISGUT.INI";
			string strSektion = "Prozentnachlass";

			// Convert.ToDateTime parses with the current culture, which matches the
			// ToShortDateString format used by schreibeINI on the same machine.
			this.dtpGueltigAb.Value = System.Convert.ToDateTime(MiroRo.MiroRoNET.GetIni(strSektion, "AbDatum", System.DateTime.Now.ToShortDateString(), strIniDatei));
			this.dtpGueltigAb.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "AbDatumAktiv", "FALSE", strIniDatei));
			this.dtpGueltigBis.Value = System.Convert.ToDateTime(MiroRo.MiroRoNET.GetIni(strSektion, "BisDatum", System.DateTime.Now.ToShortDateString(), strIniDatei));
			this.dtpGueltigBis.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "BisDatumAktiv", "FALSE", strIniDatei));

			// Index 0 is the single-value tab and 1 the set tab; an index outside the tab count
			// throws.
			this.tabControlProz.SelectedIndex = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "ProzTab", "0", strIniDatei));
			
			this.uneProz.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert", "0", strIniDatei));
			this.uneMenge1.Value = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Menge1", "0", strIniDatei));
			this.uneProz1.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert1", "0", strIniDatei));
			this.uneMenge2.Value = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Menge2", "0", strIniDatei));
			this.uneProz2.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert2", "0", strIniDatei));
			this.uneMenge3.Value = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Menge3", "0", strIniDatei));
			this.uneProz3.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert3", "0", strIniDatei));
			this.uneMenge4.Value = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Menge4", "0", strIniDatei));
			this.uneProz4.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert4", "0", strIniDatei));
			this.uneMenge5.Value = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Menge5", "0", strIniDatei));
			this.uneProz5.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Prozentwert5", "0", strIniDatei));

			// Convert.ToBoolean accepts "True"/"False" in any case, which is what schreibeINI
			// writes through bool.ToString.
			this.cbMehrfach.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "Mehrfach", "false", strIniDatei));
			this.cbEinzelposition.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "Einzelposition", "false", strIniDatei));
			this.cbRedHIS.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "ReduzierungHIS", "false", strIniDatei));
			this.cbRedKasse.Checked = System.Convert.ToBoolean(MiroRo.MiroRoNET.GetIni(strSektion, "ReduzierungKasse", "false", strIniDatei));

			this.uneMinUmsatz.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Mindesumsatz", "0", strIniDatei));
			this.uneMaxUmsatz.Value = System.Convert.ToDouble(MiroRo.MiroRoNET.GetIni(strSektion, "Maxumsatz", "0", strIniDatei));
			// Index 0 is the first combo entry; a saved index beyond the items throws
			// ArgumentOutOfRangeException.
			this.comboBoxReduzierungNurAuf.SelectedIndex = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "ReduzierungNurAuf", "0", strIniDatei));
			this.comboBoxReduzierungsgrund.SelectedIndex = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strSektion, "Reduzierungsgrund", "0", strIniDatei));
		}

		/// <summary>
		/// Writes the single-percentage value under "Prozentwert", where leseINI reads it back.
		/// </summary>
		private void schreibeINI()
		{
			// Uses the same singleton initialisation and file path as leseINI, so both methods
			// work on one file.
			HisUsr.USR_HisMandant.Exemplar().Init();
			string strIniDatei = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetPfad()+"HISGUT.INI";
			string strSektion = "Prozentnachlass";

			// Every key read by leseINI is written back here, each under the same name, so the
			// next open restores exactly this state.
			MiroRo.MiroRoNET.SetIni(this.dtpGueltigAb.Checked.ToString(), strSektion, "AbDatumAktiv", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.dtpGueltigAb.Value.ToShortDateString(), strSektion, "AbDatum", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.dtpGueltigBis.Checked.ToString(), strSektion, "BisDatumAktiv", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.dtpGueltigBis.Value.ToShortDateString(), strSektion, "BisDatum", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.cbMehrfach.Checked.ToString(), strSektion, "Mehrfach", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.cbEinzelposition.Checked.ToString(), strSektion, "Einzelposition", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.cbRedHIS.Checked.ToString(), strSektion, "ReduzierungHIS", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.cbRedKasse.Checked.ToString(), strSektion, "ReduzierungKasse", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMinUmsatz.Value.ToString(), strSektion, "Mindesumsatz", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMaxUmsatz.Value.ToString(), strSektion, "Maxumsatz", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.comboBoxReduzierungNurAuf.SelectedIndex.ToString(), strSektion, "ReduzierungNurAuf", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.comboBoxReduzierungsgrund.SelectedIndex.ToString(), strSektion, "Reduzierungsgrund", strIniDatei);
			// The tab index is saved, so the next form opens on the same tab.
			MiroRo.MiroRoNET.SetIni(this.tabControlProz.SelectedIndex.ToString(), strSektion, "ProzTab", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz.Value.ToString(), strSektion, "Prozentwert", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMenge1.Value.ToString(), strSektion, "Menge1", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz1.Value.ToString(), strSektion, "Prozentwert1", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMenge2.Value.ToString(), strSektion, "Menge2", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz2.Value.ToString(), strSektion, "Prozentwert2", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMenge3.Value.ToString(), strSektion, "Menge3", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz3.Value.ToString(), strSektion, "Prozentwert3", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMenge4.Value.ToString(), strSektion, "Menge4", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz4.Value.ToString(), strSektion, "Prozentwert4", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneMenge5.Value.ToString(), strSektion, "Menge5", strIniDatei);
			MiroRo.MiroRoNET.SetIni(this.uneProz5.Value.ToString(), strSektion, "Prozentwert5", strIniDatei);
		}

		/// <summary>
		/// Validation comes first and stops on the first problem. schreibeDaten returns 1 on
		/// success, -1 after a reported write error and 0 when the user declines the confirmation.
		/// Any nonzero result saves the settings and closes, and only 0 keeps the form open for
		/// changes.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (this.ValidiereDaten())
			{
				if (schreibeDaten() != 0)
				{
					this.schreibeINI();
					this.Close();
				}
			}
		}

		/// <summary>
		/// Saves the current settings even on cancel. The button's DialogResult of Cancel closes
		/// the form when it is shown modally.
		/// </summary>
		private void btnAbbrechen_Click(object sender, System.EventArgs e)
		{
			this.schreibeINI();
		}

		private void lbKunde_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			
		}

		/// <summary>
		/// A right click offers to remove the currently selected customer row; No is the default
		/// button, so Enter keeps the row.
		/// </summary>
		private void lbKunde_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
            if (e.Button == MouseButtons.Right)
            {
                if (lbKunde.SelectedIndex != -1)
                {
                    string strAuswahl = lbKunde.SelectedItem.ToString();
                    DialogResult antwort = System.Windows.Forms.MessageBox.Show(String.Format("Möchten Sie ausgewählten Kunden löschen?\n{0}", strAuswahl), "Auswahl löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

                    if (antwort == System.Windows.Forms.DialogResult.Yes)
                    {
                        lbKunde.Items.RemoveAt(lbKunde.SelectedIndex);
                    }
                }
            }
		}

		/// <summary>
		/// Collects the form data, asks for confirmation, writes the coupons through
		/// schreibeKunden, reports the outcome and offers printing.
		/// </summary>
		private Int32 schreibeDaten()
		{
			// Result: 1 after success, -1 after any reported error, 0 when the user answers No to
			// the confirmation.
			int iErfogreich = 1;
			string strGueltigAb = "";
			string strGueltigBis = "";
			string strAktionstext = "";
			double [] arrdProz = null;
			System.Collections.ArrayList arrProz = new System.Collections.ArrayList();

			// The customer array has one slot per list row, so its length is also the customer
			// count used in the message below.
			string[] strKunden = new string[this.lbKunde.Items.Count];
			string[] strKundNamen = new string[this.lbKunde.Items.Count];
			int iNumKunde = 0;

			string strPersonalnummer = "";
			string[] personal = new string[this.lbPersonal.Items.Count];
			string[] personalName = new string[this.lbPersonal.Items.Count];

			this.lbKunde.Items.CopyTo(strKunden, 0);
			string[] zuAufZeilen                   = null;
			// geht alle Zeilen in der Liste durch und speichert die Kundennummern in ein extra Array
			foreach(string zu in strKunden)
			{
				if (zu.Length>0)
				{
					zuAufZeilen = zu.Split('\t');
					if (zuAufZeilen.Length>1)
					{
						strKundNamen[iNumKunde++] = zuAufZeilen[0];
					}
				}
			}


			// Only one staff row can exist, so the last number found is the staff number handed to
			// schreibeKunden.
			this.lbPersonal.Items.CopyTo(personal, 0);
			zuAufZeilen                   = null;
			
			foreach(string zu in personal)
			{
				if (zu.Length>0)
				{
					zuAufZeilen = zu.Split('\t');
					if (zuAufZeilen.Length>1)
					{
						strPersonalnummer = zuAufZeilen[0];
					}
				}
			}

			// A checked date becomes yyyyMMdd with zero padding, for example month 3 and day 5
			// become "0305" after the four-digit year. An unchecked picker leaves an empty string.
			if (this.dtpGueltigAb.Checked)
			{
				DateTime dt = this.dtpGueltigAb.Value;
				strGueltigAb = string.Format("{0:D04}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);  
			}

			if (this.dtpGueltigBis.Checked)
			{
				DateTime dt = this.dtpGueltigBis.Value;
				strGueltigBis = string.Format("{0:D04}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);  
			}

			// The single-value tab always yields exactly one percentage.
			if (this.tabControlProz.SelectedIndex == 0)
			{
				arrdProz = new double[1]; 
				arrdProz[0] = (double)this.uneProz.Value;
			}
			else if (this.tabControlProz.SelectedIndex == 1)
			{
				// Each row with a quantity above 0 and a percentage above 0 adds that percentage
				// quantity times, in row order. With rows 2×50, 6×20 and 20×10 the array is 50,
				// 50, six times 20 and twenty times 10, which is 28 values. Convert turns an empty
				// nullable editor into 0, so such a row is skipped.
				if (Convert.ToInt32(this.uneMenge1.Value) > 0 && Convert.ToDouble(this.uneProz1.Value) > 0)
				{
					for (int i = 0; i < Convert.ToInt32(this.uneMenge1.Value); i++)
					{
						arrProz.Add(Convert.ToDouble(this.uneProz1.Value));
					}
				}

				if (Convert.ToInt32(this.uneMenge2.Value) > 0 && Convert.ToDouble(this.uneProz2.Value) > 0)
				{
					for (int i = 0; i < Convert.ToInt32(this.uneMenge2.Value); i++)
					{
						arrProz.Add(Convert.ToDouble(this.uneProz2.Value));
					}
				}

				if (Convert.ToInt32(this.uneMenge3.Value) > 0 && Convert.ToDouble(this.uneProz3.Value) > 0)
				{
					for (int i = 0; i < Convert.ToInt32(this.uneMenge3.Value); i++)
					{
						arrProz.Add(Convert.ToDouble(this.uneProz3.Value));
					}
				}

				if (Convert.ToInt32(this.uneMenge4.Value) > 0 && Convert.ToDouble(this.uneProz4.Value) > 0)
				{
					for (int i = 0; i < Convert.ToInt32(this.uneMenge4.Value); i++)
					{
						arrProz.Add(Convert.ToDouble(this.uneProz4.Value));
					}
				}

				if (Convert.ToInt32(this.uneMenge5.Value) > 0 && Convert.ToDouble(this.uneProz5.Value) > 0)
				{
					for (int i = 0; i < Convert.ToInt32(this.uneMenge5.Value); i++)
					{
						arrProz.Add(Convert.ToDouble(this.uneProz5.Value));
					}
				}
				
				// schreibeKunden takes a double array, so the ArrayList is copied over element by
				// element.
				arrdProz = new double[arrProz.Count];
				int j = 0;
				foreach (double d in arrProz)
				{
					arrdProz[j++] = d;
				}

	
			}

			// The editor value can be null when the field was never filled; the action text then
			// stays empty.
			if (this.txtAktion.Value != null)
			{
				strAktionstext = this.txtAktion.Value.ToString();
			}

            int iKunden = strKundNamen.Length;

            int iProz = arrdProz.Length;

            string strMeldung = "";
            // The wording depends on the customers (none, one, several) and the percentages (one,
            // several). For example, 3 customers with the 28-value set give "Es werden für 3
            // Kunden je 28 Nachlässe generiert."
            if ((iKunden > 1) && (iProz > 1))
            {
                strMeldung = String.Format("Es werden für {0} Kunden je {1} Nachlässe generiert.", iKunden, iProz);
            }
            else if ((iKunden == 1) && (iProz > 1))
            {
                strMeldung = String.Format("Es werden für einen Kunden {0} Nachlässe generiert.", iProz);
            }
            else if ((iKunden < 1) && (iProz > 1))
            {
                strMeldung = String.Format("Es werden {0} Nachlässe generiert.", iProz);
            }
            else if ((iKunden > 1) && (iProz == 1))
            {
                strMeldung = String.Format("Für {0} Kunden wird ein Nachlass generiert.", iKunden);
            }
            else if ((iKunden == 1) && (iProz == 1))
            {
                strMeldung = String.Format("Für einen Kunde wird ein Nachlass generiert.");
            }
            else if ((iKunden < 1) && (iProz == 1))
            {
                strMeldung = String.Format("Es wird ein Nachlass generiert.");
            }

            // Yes is the default button; answering No writes nothing and returns 0, so btnOK_Click
            // keeps the form open.
            if (System.Windows.Forms.MessageBox.Show(strMeldung, "Frage", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.No)
				return 0;

			int iRows = 0;
			// One call writes all coupons for all customers; iRows receives the number of records
			// created.
			int iMeldung = m_ProzNachlass.schreibeKunden(m_strMandant, "000", m_strIDAktion,
				strAktionstext, 
                strKundNamen, strPersonalnummer,
				strGueltigAb, strGueltigBis,
				this.cbMehrfach.Checked,
				this.cbEinzelposition.Checked,
				this.cbRedHIS.Checked,
				this.cbRedKasse.Checked,
				(double)this.uneMinUmsatz.Value,
				(double)this.uneMaxUmsatz.Value, 
				this.comboBoxReduzierungNurAuf.SelectedIndex,
				this.comboBoxReduzierungsgrund.SelectedIndex,
				arrdProz,
                out iRows);
			// 1 means success, 0 means no percentage values were passed, -1 means the action ID is
			// already taken, and any other code is a general write error.
			switch (iMeldung)
			{
				case 1 :
					if (iRows > 1)
						System.Windows.Forms.MessageBox.Show("Es wurden "+iRows+" Sätze erfolgreich angelegt");
					else
						System.Windows.Forms.MessageBox.Show("Es wurden ein Satz erfolgreich angelegt!");
					break;
				case 0 :
					System.Windows.Forms.MessageBox.Show("Es wurden keine Prozentwert übergeben!");
					iErfogreich = -1;
					break;
				case -1 :
					System.Windows.Forms.MessageBox.Show("Die ID für die Aktion ist schon belegt!");
					iErfogreich = -1;
					break;
				default :
					System.Windows.Forms.MessageBox.Show("Es ein Fehler beim Schreiben der Daten aufgetreten!");
					iErfogreich = -1;
					break;
			}

			// Printing is offered only after a successful write and uses the ID reserved in the
			// constructor.
			if (iMeldung == 1)
			{
				if (System.Windows.Forms.MessageBox.Show(String.Format("Soll die Aktion {0} gedruckt werden?", m_strIDAktion), "Frage", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.Yes)
					druckeAktion(this.m_strMandant, this.m_strIDAktion);
			}

			return iErfogreich;
		}

		/// <summary>
		/// Checks the staff number, the validity dates and the percentage input in that order,
		/// focusing the first offending control and returning false at the first failure.
		/// </summary>
		private bool ValidiereDaten()
		{
			bool validiert = true;
			string personal = "";

			string[] personals = new string[this.lbPersonal.Items.Count];
			string[] personalName = new string[this.lbPersonal.Items.Count];

			this.lbPersonal.Items.CopyTo(personals, 0);
			string[] zuAufZeilen                   = null;
			
			foreach(string zu in personals)
			{
				if (zu.Length>0)
				{
					zuAufZeilen = zu.Split('\t');
					if (zuAufZeilen.Length>1)
					{
						personal = zuAufZeilen[0];
					}
				}
			}

			// A staff member is required; the customer list may be empty.
			if (personal.Length == 0)
			{
				System.Windows.Forms.MessageBox.Show("Bitte geben Sie eine gültige Personalnummer ein!");
				this.btnPersonal.Select();
				return false;
			}

			DateTime dtAb = dtpGueltigAb.Value;
			DateTime dtBis = dtpGueltigBis.Value;
			DateTime dtHeute = System.DateTime.Today;

			// Checked only when both pickers are checked; equal dates pass, and only an end
			// strictly before the start fails.
			if (dtpGueltigAb.Checked && dtpGueltigBis.Checked && dtBis.Ticks < dtAb.Ticks)
			{
				System.Windows.Forms.MessageBox.Show("Der Gültigkeitsdauer ist ungültig!");
				dtpGueltigBis.Select();
				return false;
			}

			// DateTime.Today is midnight, so an end date of today passes and only earlier days
			// fail.
			if ( dtpGueltigBis.Checked && dtBis.Ticks < dtHeute.Ticks)
			{
				System.Windows.Forms.MessageBox.Show("Der Gültigkeitsdauer liegt in der Vergangenheit!");
				dtpGueltigBis.Select();
				return false;
			}

			// The single value must be non-zero; the editor's range of 0 to 100 means it must be
			// above 0.
			if (this.tabControlProz.SelectedIndex == 0)
			{
				if (Convert.ToDouble(this.uneProz.Value) == 0)
				{
					System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültigen Prozentwert ein!");
					this.uneProz.Select();
					this.uneProz.SelectAll();
					return false;
				}
			}
			else
			{
				// All five set percentages being zero fails before quantities are looked at.
				if (Convert.ToDouble(this.uneProz1.Value) == 0 && Convert.ToDouble(this.uneProz2.Value) == 0 && Convert.ToDouble(this.uneProz3.Value) == 0 && Convert.ToDouble(this.uneProz4.Value) == 0  && Convert.ToDouble(this.uneProz5.Value) == 0)
				{
					System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültigen Prozentwert ein!");
					this.uneProz1.Select();
					this.uneProz1.SelectAll();
					return false;
				}

				// At least one row needs both a quantity and a percentage above 0, which is the
				// same condition schreibeDaten uses to expand rows.
				bool bIrgendEineMenge = false;
				if (Convert.ToInt32(this.uneMenge1.Value) > 0 && Convert.ToDouble(this.uneProz1.Value) > 0)
				{
					bIrgendEineMenge = true;
				}

				if (Convert.ToInt32(this.uneMenge2.Value) > 0 && Convert.ToDouble(this.uneProz2.Value) > 0)
				{
					bIrgendEineMenge = true;
				}

				if (Convert.ToInt32(this.uneMenge3.Value) > 0 && Convert.ToDouble(this.uneProz3.Value) > 0)
				{
					bIrgendEineMenge = true;
				}

				if (Convert.ToInt32(this.uneMenge4.Value) > 0 && Convert.ToDouble(this.uneProz4.Value) > 0)
				{
					bIrgendEineMenge = true;
				}

				if (Convert.ToInt32(this.uneMenge5.Value) > 0 && Convert.ToDouble(this.uneProz5.Value) > 0)
				{
					bIrgendEineMenge = true;
				}

				// When no row is complete, the first row that has a percentage but no quantity
				// gets the focus and the message.
				if (!bIrgendEineMenge)
				{
					if (Convert.ToDouble(this.uneProz1.Value) > 0)
					{
						System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültige Menge ein!");
						this.uneMenge1.Select();
						this.uneMenge1.SelectAll();
						return false;
					}

					if (Convert.ToDouble(this.uneProz2.Value) > 0)
					{
						System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültige Menge ein!");
						this.uneMenge2.Select();
						this.uneMenge2.SelectAll();
						return false;
					}

					if (Convert.ToDouble(this.uneProz3.Value) > 0)
					{
						System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültige Menge ein!");
						this.uneMenge3.Select();
						this.uneMenge3.SelectAll();
						return false;
					}

					if (Convert.ToDouble(this.uneProz4.Value) > 0)
					{
						System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültige Menge ein!");
						this.uneMenge4.Select();
						this.uneMenge4.SelectAll();
						return false;
					}

					if (Convert.ToDouble(this.uneProz5.Value) > 0)
					{
						System.Windows.Forms.MessageBox.Show("Geben Sie bitte einen gültige Menge ein!");
						this.uneMenge5.Select();
						this.uneMenge5.SelectAll();
						return false;
					}
				}
			}

			return validiert;
		}

		/// <summary>
		/// Returns 1 after the report was handed to druckeListe. It returns 0 when no stored row
		/// matches the action or when the print-options dialog is not confirmed with OK.
		/// </summary>
		public int druckeAktion(string strMandant, string strIDAktion)
		{
			int iCode = 1;

			// AUSW001.dbf and its index are created in this temporary directory, which is also
			// passed to druckeListe as the data location.
			string strTmpDir = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
			string strFusszeile1 = string.Empty;
			string strFusszeile2 = string.Empty;
			string strFusszeile3 = string.Empty;
			bool bRows = false;

			// The wait indicator starts before any file work and is ended in finally, even when an
			// exception leaves this method.
			HISForm.Tools.AI_Waiter wait = new HISForm.Tools.AI_Waiter();
			wait.BeginWait();
			TaldeVik.DBDatei dbfAusw001 = null;
			TaldeVik.DBDatei dbf = null;
			try
			{
				dbfAusw001 = new TaldeVik.DBDatei();
				//*-Datenbank* Prozentchecks anlegen "AUSW001.dbf" 
				{
					string strFile = string.Empty;

					// Builds the temporary table from aDruckAuswFelder and indexes it on customer
					// surname, first name, mandant, REF_NR and POS.
					dbfAusw001.HISCreate(strTmpDir+"AUSW001.dbf", aDruckAuswFelder, false);
					dbfAusw001.InitFelder();
					dbfAusw001.CreateIndex(strTmpDir+"AUSW001.NTX", "KUNDNNAME+KUNDVNAME+MANDANT+REF_NR+POS", false);
				}
				//-Alle Sätze zur Aktions-ID holen-----------*
				//*-Datenbank* Prozentwerte "PROZGUTK" 
				dbf = new TaldeVik.DBDatei("PROZGUTK");
				// Positions on the PROZGUID tag of PROZGUTK; the seek key is the mandant followed
				// by the action ID.
				dbf.select("PROZGUID");
				string strEDVNr = "";
				string strVornameKunde = "";
				string strName = "";
				if (dbf.HISSeek(strMandant+strIDAktion) == TaldeVik.DBCode.__r4success)
				{
					bRows = true;
					// Rows are copied while the action ID of the current row still matches, so the
					// walk stops at the first row of the next action or at end of file.
					while (!dbf.eof() && strIDAktion==dbf.GetTrim("ID_AKTION"))
					{
						//-Wanne einlegen-
						dbfAusw001.NeuAppend();
						dbfAusw001.HISLock();

						dbfAusw001.Put("MANDANT",dbf.GetTrim("MANDANT"));
						dbfAusw001.Put("REF_NR",dbf.GetTrim("REF_NR"));
						dbfAusw001.Put("POS",dbf.GetTrim("POS"));
						// The barcode is MANDANT, REF_NR and POS concatenated, followed by the
						// digit from berechPruefSumme; with full widths that is 2 + 10 + 3 + 1 =
						// 16 characters, the BARCODE width.
						strEDVNr = dbf.GetTrim("MANDANT")+ dbf.GetTrim("REF_NR")+ dbf.GetTrim("POS");
						dbfAusw001.Put("BARCODE",string.Format("{0}{1}", strEDVNr, berechPruefSumme(strEDVNr)));
						dbfAusw001.Put("STATUS",dbf.GetTrim("STATUS"));
						dbfAusw001.Put("ID_AKTION",dbf.GetTrim("ID_AKTION"));
						dbfAusw001.Put("AKTIONTXT",dbf.GetTrim("AKTIONTXT"));
						dbfAusw001.Put("KUNDNR",dbf.GetTrim("KUNDNR"));
						// strName and strVornameKunde are reused, first for the customer's surname
						// and first name and then for the staff member's.
						getKundName(dbf.GetTrim("KUNDNR"), out strName, out strVornameKunde);
						dbfAusw001.Put("KUNDNNAME",strName);
						dbfAusw001.Put("KUNDVNAME",strVornameKunde);
						dbfAusw001.Put("PERSNR",dbf.GetTrim("PERSNR"));
						getPersonalName(dbf.GetTrim("PERSNR"), out strName, out strVornameKunde);
						dbfAusw001.Put("PERSNNAME",strName);
						dbfAusw001.Put("PERSVNAME",strVornameKunde);
						dbfAusw001.PutDatum("AUSSTDATUM",dbf.GetDatum("AUSSTDATUM"));
						dbfAusw001.Put("PROZENT",dbf.GetDouble("PROZENT"));
						dbfAusw001.Put("MEHRFACH",dbf.GetTrim("MEHRFACH"));
						DateTime dtGueltigVon = dbf.GetDatum("GUELTIGVON");
						// DateTime.MinValue is treated as an empty date and is not written, so the
						// field stays blank in the temporary table.
						if (dtGueltigVon != DateTime.MinValue)
						{
							dbfAusw001.PutDatum("GUELTIGVON",dtGueltigVon);
						}
						DateTime dtGueltigBis = dbf.GetDatum("GUELTIGBIS");
						if (dtGueltigBis != DateTime.MinValue)
						{
							dbfAusw001.PutDatum("GUELTIGBIS",dtGueltigBis);
						}
						dbfAusw001.Put("EINZEL_BON",dbf.GetTrim("EINZEL_BON"));
						dbfAusw001.Put("HISREDUZ",dbf.GetTrim("HISREDUZ"));
						dbfAusw001.Put("KASSEREDU",dbf.GetTrim("KASSEREDU"));
						dbfAusw001.Put("RAB_VKART",dbf.GetTrim("RAB_VKART"));
						dbfAusw001.Put("RED_GRUND",dbf.GetTrim("RED_GRUND"));
						dbfAusw001.Put("MIN_VK",dbf.GetDouble("MIN_VK"));
						dbfAusw001.Put("MAX_VK",dbf.GetDouble("MAX_VK"));
						dbfAusw001.unlock();
						// DRUCKDAT is stamped only while it is still empty, so a reprint keeps the
						// first stamp.
						if (dbf.GetDatum("DRUCKDAT") == DateTime.MinValue)
						{
							dbf.HISLock();
							dbf.PutDatum("DRUCKDAT");
							dbf.unlock();
						}
						dbf.HISSkip();
					}
				}
			}
			finally
			{
				// Both tables are closed before the report runs, so the report reads the finished
				// AUSW001 file.
				wait.EndWait();
				if (dbf != null && dbf.isValid()) dbf.close();
				if (dbfAusw001 != null && dbfAusw001.isValid()) dbfAusw001.close();

			}
			if (bRows)
			{
				HisGui.Drucken.frmDruckOptionen frm = new HisGui.Drucken.frmDruckOptionen("ProzentCoupon");
				//*-Anzeigen-------------*
				if (frm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
				{
                    // When the options dialog does not request immediate printing, druckeListe
                    // receives true for its preview flag, because the argument is the negation of
                    // Sofortdruck.
                    MiroRo.Drucken.AI_DruckBasis.druckeListe("ProzentCoupon", frm.Report, frm.Drucker, frm.Seitenausrichtung, strTmpDir, !frm.Sofortdruck, "ProzentCoupon", strFusszeile1, strFusszeile2, strFusszeile3, "", "", true);
				}
				else
					return 0;
			}
			else
				return 0;

			return iCode;
		}

		/// <summary>
		/// Computes one check digit from a string of decimal digits. Going left to right from the
		/// first character, alternate digits are counted with weight 3 and the others with weight
		/// 1; the weighted sum's distance to the next multiple of 10 is returned. A non-digit
		/// character makes Convert.ToInt32 throw.
		/// </summary>
		private int berechPruefSumme(string strEDVNr)
		{
			int iPruefSumme = 0;
			int iLenStr = strEDVNr.Length;
			string strZ;
			int iSummeU = iPruefSumme;
			int iSummeGerade = iPruefSumme;
			int iSummeUngerade = iPruefSumme;;

			// For an even length the loop handles pairs; "1234" gives weight-3 digits 1+3 = 4 and
			// weight-1 digits 2+4 = 6, so 12+6 = 18, 18 mod 10 = 8, and the result is 2.
			if ((iLenStr % 2) == 0 )
			{
				// für gerade Zahlen
				for (int i = 1; i < iLenStr; i+=2) // gerade Zahlen
				{
					strZ = strEDVNr.Substring(i, 1);
					iSummeGerade = iSummeGerade+ System.Convert.ToInt32(strZ);
					strZ = strEDVNr.Substring(i-1, 1);
					iSummeUngerade = iSummeUngerade+ System.Convert.ToInt32(strZ);
				}
			}
			else
			{
				// für ungerade Zahlen
				for (int i = 1; i <= iLenStr; i+=2) // gerade Zahlen
				{
					// For an odd length the last digit has no partner and is added to the weight-3
					// sum alone; "12345" gives 1+3+5 = 9 and 2+4 = 6, 27+6 = 33, so the result is
					// 7.
					if (iLenStr == i)
					{
						//hinterer Eintrage stimmt nahme die nicht mit zur Summe dazu
						strZ = strEDVNr.Substring(i-1, 1);
						iSummeUngerade = iSummeUngerade+ System.Convert.ToInt32(strZ);
					}
					else
					{
						// normales addieren
						strZ = strEDVNr.Substring(i, 1);
						iSummeGerade = iSummeGerade+ System.Convert.ToInt32(strZ);
						strZ = strEDVNr.Substring(i-1, 1);
						iSummeUngerade = iSummeUngerade+ System.Convert.ToInt32(strZ);
					}
				}
			}
			// A sum that is already a multiple of 10 yields 0 instead of 10, keeping the result a
			// single digit.
			iSummeU = ((iSummeUngerade*3)+iSummeGerade)%10;
            if (iSummeU != 0)
            {
                return 10 - iSummeU;
            }
            return 0;
		}

		/// <summary>
		/// Reprints an existing action chosen in a separate dialog and then closes this form,
		/// whether or not anything was printed.
		/// </summary>
		private void btnNachdrucken_Click(object sender, System.EventArgs e)
		{
			HisGui.Prozentnachlass.frmAktionNachdrucken dlgAktionNachdrucken = new HisGui.Prozentnachlass.frmAktionNachdrucken();

			if (dlgAktionNachdrucken.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				// The entered ID is parsed as an unsigned number and zero-padded to ten digits, so
				// "42" becomes "0000000042". Non-numeric or negative input throws.
				string strAktionID = String.Format("{0:D10}", System.Convert.ToUInt64(dlgAktionNachdrucken.AktionID));
				// A result of 0 shows the "no data" message, which also appears when the
				// print-options dialog was cancelled.
				if (druckeAktion(this.m_strMandant, strAktionID) == 0)
				{
					System.Windows.Forms.MessageBox.Show(String.Format("Für die Aktions-ID {0} wurden keine Daten gefunden!", strAktionID));
				}
			}

			this.Close();
		}

        /// <summary>
        /// Column layout of the temporary AUSW001 table: C for text, D for 8-character dates, N for
        /// numbers with width and decimals. PROZENT with 6,2 fits 100.00 exactly. The KUNDNR width
        /// is read from the settings whenever a form instance is created.
        /// </summary>
        private TaldeVik.FIELD4INFONet[] aDruckAuswFelder = new TaldeVik.FIELD4INFONet[]{
            new TaldeVik.FIELD4INFONet( "BARCODE", 'C', 16, 0, 0),
            new TaldeVik.FIELD4INFONet( "MANDANT", 'C', 2, 0, 0),
            new TaldeVik.FIELD4INFONet( "REF_NR"	, 'C', 10, 0, 0),
            new TaldeVik.FIELD4INFONet( "POS"	, 'C', 3, 0, 0),
            new TaldeVik.FIELD4INFONet( "STATUS"	, 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "ID_AKTION", 'C', 10, 0, 0),
            new TaldeVik.FIELD4INFONet( "AKTIONTXT", 'C', 30, 0, 0),
            new TaldeVik.FIELD4INFONet( "KUNDNR"	, 'C', Convert.ToUInt16(MiroRo.Misc.AI_Einstellungen.LenKundenNr), 0, 0),
            new TaldeVik.FIELD4INFONet( "KUNDNNAME", 'C', 30, 0, 0),
            new TaldeVik.FIELD4INFONet( "KUNDVNAME", 'C', 30, 0, 0),
            new TaldeVik.FIELD4INFONet( "PERSNR"	, 'C', 6, 0, 0),
            new TaldeVik.FIELD4INFONet( "PERSNNAME", 'C', 30, 0, 0),
            new TaldeVik.FIELD4INFONet( "PERSVNAME", 'C', 30, 0, 0),
            new TaldeVik.FIELD4INFONet( "AUSSTDATUM", 'D', 8, 0, 0),
            new TaldeVik.FIELD4INFONet( "PROZENT"	, 'N', 6, 2, 0),
            new TaldeVik.FIELD4INFONet( "MEHRFACH"	, 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "GUELTIGVON", 'D', 8, 0, 0),
            new TaldeVik.FIELD4INFONet( "GUELTIGBIS", 'D', 8, 0, 0),
            new TaldeVik.FIELD4INFONet( "EINZEL_BON", 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "HISREDUZ"	, 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "KASSEREDU", 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "RAB_VKART", 'C', 1, 0, 0),
            new TaldeVik.FIELD4INFONet( "RED_GRUND", 'C', 3, 0, 0),
            new TaldeVik.FIELD4INFONet( "MIN_VK"	, 'N', 10, 2, 0),
            new TaldeVik.FIELD4INFONet( "MAX_VK"	, 'N', 10, 2, 0)};

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Disposes only the designer components container; the model object is released in the
			// finalizer.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Designer layout. Several parameter controls start disabled: both reduction check boxes,
		/// both turnover editors and the reduction reason. Both date pickers refuse dates before
		/// their MinDate. The quantity editors allow 0 to 100, the percentage editors 0 to 100 with
		/// two decimals, and the turnover editors 0 to 10000.
		/// </summary>
		private void InitializeComponent()
		{
			this.txtAktion = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.lblAktion = new Infragistics.Win.Misc.UltraLabel();
			this.tabControlProz = new System.Windows.Forms.TabControl();
			this.tabPageEinzel = new System.Windows.Forms.TabPage();
			this.uneProz = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz = new System.Windows.Forms.Label();
			this.tabPageSet = new System.Windows.Forms.TabPage();
			this.uneProz5 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMenge5 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz5 = new System.Windows.Forms.Label();
			this.lblMenge5 = new System.Windows.Forms.Label();
			this.uneProz4 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMenge4 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz4 = new System.Windows.Forms.Label();
			this.lblMenge4 = new System.Windows.Forms.Label();
			this.uneProz3 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMenge3 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz3 = new System.Windows.Forms.Label();
			this.lblMenge3 = new System.Windows.Forms.Label();
			this.uneProz2 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMenge2 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz2 = new System.Windows.Forms.Label();
			this.lblMenge2 = new System.Windows.Forms.Label();
			this.uneProz1 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMenge1 = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lblProz1 = new System.Windows.Forms.Label();
			this.lblMenge1 = new System.Windows.Forms.Label();
			this.btnKunde = new System.Windows.Forms.Button();
			this.lblKunde = new Infragistics.Win.Misc.UltraLabel();
			this.lblPersonal = new Infragistics.Win.Misc.UltraLabel();
			this.btnPersonal = new System.Windows.Forms.Button();
			this.grpGueltigkeitsdauer = new System.Windows.Forms.GroupBox();
			this.lblGueltigBis = new System.Windows.Forms.Label();
			this.lblGueltigAb = new System.Windows.Forms.Label();
			this.dtpGueltigBis = new System.Windows.Forms.DateTimePicker();
			this.dtpGueltigAb = new System.Windows.Forms.DateTimePicker();
			this.cbMehrfach = new System.Windows.Forms.CheckBox();
			this.cbEinzelposition = new System.Windows.Forms.CheckBox();
			this.cbRedHIS = new System.Windows.Forms.CheckBox();
			this.cbRedKasse = new System.Windows.Forms.CheckBox();
			this.lblMinUmsatz = new System.Windows.Forms.Label();
			this.lblMaxUmsatz = new System.Windows.Forms.Label();
			this.comboBoxReduzierungNurAuf = new System.Windows.Forms.ComboBox();
			this.lblReduzierungNurAuf = new Infragistics.Win.Misc.UltraLabel();
			this.lblReduzierungsgrund = new Infragistics.Win.Misc.UltraLabel();
			this.comboBoxReduzierungsgrund = new System.Windows.Forms.ComboBox();
			this.btnAbbrechen = new Infragistics.Win.Misc.UltraButton();
			this.btnOK = new Infragistics.Win.Misc.UltraButton();
			this.grpParameter = new System.Windows.Forms.GroupBox();
			this.uneMaxUmsatz = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.uneMinUmsatz = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
			this.lbKunde = new System.Windows.Forms.ListBox();
			this.lbPersonal = new System.Windows.Forms.ListBox();
			this.btnNachdrucken = new Infragistics.Win.Misc.UltraButton();
			((System.ComponentModel.ISupportInitialize)(this.txtAktion)).BeginInit();
			this.tabControlProz.SuspendLayout();
			this.tabPageEinzel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneProz)).BeginInit();
			this.tabPageSet.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneProz5)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge5)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge1)).BeginInit();
			this.grpGueltigkeitsdauer.SuspendLayout();
			this.grpParameter.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneMaxUmsatz)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMinUmsatz)).BeginInit();
			this.SuspendLayout();
			// 
			// txtAktion
			// 
			this.txtAktion.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.txtAktion.Location = new System.Drawing.Point(255, 11);
			this.txtAktion.Name = "txtAktion";
			this.txtAktion.Size = new System.Drawing.Size(239, 24);
			this.txtAktion.TabIndex = 1;
			this.txtAktion.Text = "Wer rettet den Schuh?";
			// 
			// lblAktion
			// 
			this.lblAktion.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblAktion.Location = new System.Drawing.Point(23, 15);
			this.lblAktion.Name = "lblAktion";
			this.lblAktion.Size = new System.Drawing.Size(100, 23);
			this.lblAktion.TabIndex = 0;
			this.lblAktion.Text = "Aktion";
			// 
			// tabControlProz
			// 
			this.tabControlProz.Controls.Add(this.tabPageEinzel);
			this.tabControlProz.Controls.Add(this.tabPageSet);
			this.tabControlProz.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.tabControlProz.Location = new System.Drawing.Point(17, 269);
			this.tabControlProz.Name = "tabControlProz";
			this.tabControlProz.SelectedIndex = 0;
			this.tabControlProz.Size = new System.Drawing.Size(481, 219);
			this.tabControlProz.TabIndex = 10;
			// 
			// tabPageEinzel
			// 
			this.tabPageEinzel.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageEinzel.Controls.Add(this.uneProz);
			this.tabPageEinzel.Controls.Add(this.lblProz);
			this.tabPageEinzel.Location = new System.Drawing.Point(4, 25);
			this.tabPageEinzel.Name = "tabPageEinzel";
			this.tabPageEinzel.Padding = new System.Windows.Forms.Padding(3);
			this.tabPageEinzel.Size = new System.Drawing.Size(473, 190);
			this.tabPageEinzel.TabIndex = 0;
			this.tabPageEinzel.Text = "Einzel-Prozentwert";
			// 
			// uneProz
			// 
			this.uneProz.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.uneProz.Location = new System.Drawing.Point(234, 88);
			this.uneProz.MaskInput = "nnn.nn";
			this.uneProz.MaxValue = 100D;
			this.uneProz.MinValue = 0;
			this.uneProz.Name = "uneProz";
			this.uneProz.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz.PromptChar = ' ';
			this.uneProz.Size = new System.Drawing.Size(75, 25);
			this.uneProz.TabIndex = 69;
			// 
			// lblProz
			// 
			this.lblProz.AutoSize = true;
			this.lblProz.Location = new System.Drawing.Point(133, 88);
			this.lblProz.Name = "lblProz";
			this.lblProz.Size = new System.Drawing.Size(79, 16);
			this.lblProz.TabIndex = 21;
			this.lblProz.Text = "Pozentwert :";
			// 
			// tabPageSet
			// 
			this.tabPageSet.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageSet.Controls.Add(this.uneProz5);
			this.tabPageSet.Controls.Add(this.uneMenge5);
			this.tabPageSet.Controls.Add(this.lblProz5);
			this.tabPageSet.Controls.Add(this.lblMenge5);
			this.tabPageSet.Controls.Add(this.uneProz4);
			this.tabPageSet.Controls.Add(this.uneMenge4);
			this.tabPageSet.Controls.Add(this.lblProz4);
			this.tabPageSet.Controls.Add(this.lblMenge4);
			this.tabPageSet.Controls.Add(this.uneProz3);
			this.tabPageSet.Controls.Add(this.uneMenge3);
			this.tabPageSet.Controls.Add(this.lblProz3);
			this.tabPageSet.Controls.Add(this.lblMenge3);
			this.tabPageSet.Controls.Add(this.uneProz2);
			this.tabPageSet.Controls.Add(this.uneMenge2);
			this.tabPageSet.Controls.Add(this.lblProz2);
			this.tabPageSet.Controls.Add(this.lblMenge2);
			this.tabPageSet.Controls.Add(this.uneProz1);
			this.tabPageSet.Controls.Add(this.uneMenge1);
			this.tabPageSet.Controls.Add(this.lblProz1);
			this.tabPageSet.Controls.Add(this.lblMenge1);
			this.tabPageSet.Location = new System.Drawing.Point(4, 25);
			this.tabPageSet.Name = "tabPageSet";
			this.tabPageSet.Padding = new System.Windows.Forms.Padding(3);
			this.tabPageSet.Size = new System.Drawing.Size(473, 190);
			this.tabPageSet.TabIndex = 1;
			this.tabPageSet.Text = "Set von Prozentwerten";
			// 
			// uneProz5
			// 
			this.uneProz5.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneProz5.Location = new System.Drawing.Point(377, 155);
			this.uneProz5.MaskInput = "nnn.nn";
			this.uneProz5.MaxValue = 100;
			this.uneProz5.MinValue = 0;
			this.uneProz5.Name = "uneProz5";
			this.uneProz5.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz5.PromptChar = ' ';
			this.uneProz5.Size = new System.Drawing.Size(70, 25);
			this.uneProz5.TabIndex = 18;
			// 
			// uneMenge5
			// 
			this.uneMenge5.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneMenge5.Location = new System.Drawing.Point(86, 150);
			this.uneMenge5.MaxValue = 100;
			this.uneMenge5.MinValue = 0;
			this.uneMenge5.Name = "uneMenge5";
			this.uneMenge5.PromptChar = ' ';
			this.uneMenge5.Size = new System.Drawing.Size(80, 25);
			this.uneMenge5.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always;
			this.uneMenge5.TabIndex = 16;
			// 
			// lblProz5
			// 
			this.lblProz5.AutoSize = true;
			this.lblProz5.Location = new System.Drawing.Point(244, 155);
			this.lblProz5.Name = "lblProz5";
			this.lblProz5.Size = new System.Drawing.Size(87, 16);
			this.lblProz5.TabIndex = 17;
			this.lblProz5.Text = "Prozentwert 5";
			// 
			// lblMenge5
			// 
			this.lblMenge5.AutoSize = true;
			this.lblMenge5.Location = new System.Drawing.Point(20, 155);
			this.lblMenge5.Name = "lblMenge5";
			this.lblMenge5.Size = new System.Drawing.Size(50, 16);
			this.lblMenge5.TabIndex = 15;
			this.lblMenge5.Text = "Menge";
			// 
			// uneProz4
			// 
			this.uneProz4.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneProz4.Location = new System.Drawing.Point(377, 121);
			this.uneProz4.MaskInput = "nnn.nn";
			this.uneProz4.MaxValue = 100;
			this.uneProz4.MinValue = 0;
			this.uneProz4.Name = "uneProz4";
			this.uneProz4.Nullable = true;
			this.uneProz4.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz4.PromptChar = ' ';
			this.uneProz4.Size = new System.Drawing.Size(70, 25);
			this.uneProz4.TabIndex = 14;
			// 
			// uneMenge4
			// 
			this.uneMenge4.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneMenge4.Location = new System.Drawing.Point(86, 116);
			this.uneMenge4.MaxValue = 100;
			this.uneMenge4.MinValue = 0;
			this.uneMenge4.Name = "uneMenge4";
			this.uneMenge4.PromptChar = ' ';
			this.uneMenge4.Size = new System.Drawing.Size(80, 25);
			this.uneMenge4.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always;
			this.uneMenge4.TabIndex = 13;
			// 
			// lblProz4
			// 
			this.lblProz4.AutoSize = true;
			this.lblProz4.Location = new System.Drawing.Point(244, 121);
			this.lblProz4.Name = "lblProz4";
			this.lblProz4.Size = new System.Drawing.Size(87, 16);
			this.lblProz4.TabIndex = 53;
			this.lblProz4.Text = "Prozentwert 4";
			// 
			// lblMenge4
			// 
			this.lblMenge4.AutoSize = true;
			this.lblMenge4.Location = new System.Drawing.Point(20, 121);
			this.lblMenge4.Name = "lblMenge4";
			this.lblMenge4.Size = new System.Drawing.Size(50, 16);
			this.lblMenge4.TabIndex = 12;
			this.lblMenge4.Text = "Menge";
			// 
			// uneProz3
			// 
			this.uneProz3.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneProz3.Location = new System.Drawing.Point(377, 87);
			this.uneProz3.MaskInput = "nnn.nn";
			this.uneProz3.MaxValue = 100D;
			this.uneProz3.MinValue = 0D;
			this.uneProz3.Name = "uneProz3";
			this.uneProz3.Nullable = true;
			this.uneProz3.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz3.PromptChar = ' ';
			this.uneProz3.Size = new System.Drawing.Size(70, 25);
			this.uneProz3.TabIndex = 11;
			// 
			// uneMenge3
			// 
			this.uneMenge3.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneMenge3.Location = new System.Drawing.Point(86, 82);
			this.uneMenge3.MaxValue = 100;
			this.uneMenge3.MinValue = 0;
			this.uneMenge3.Name = "uneMenge3";
			this.uneMenge3.PromptChar = ' ';
			this.uneMenge3.Size = new System.Drawing.Size(80, 25);
			this.uneMenge3.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always;
			this.uneMenge3.TabIndex = 9;
			// 
			// lblProz3
			// 
			this.lblProz3.AutoSize = true;
			this.lblProz3.Location = new System.Drawing.Point(244, 87);
			this.lblProz3.Name = "lblProz3";
			this.lblProz3.Size = new System.Drawing.Size(87, 16);
			this.lblProz3.TabIndex = 10;
			this.lblProz3.Text = "Prozentwert 3";
			// 
			// lblMenge3
			// 
			this.lblMenge3.AutoSize = true;
			this.lblMenge3.Location = new System.Drawing.Point(20, 87);
			this.lblMenge3.Name = "lblMenge3";
			this.lblMenge3.Size = new System.Drawing.Size(50, 16);
			this.lblMenge3.TabIndex = 8;
			this.lblMenge3.Text = "Menge";
			// 
			// uneProz2
			// 
			this.uneProz2.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneProz2.Location = new System.Drawing.Point(377, 53);
			this.uneProz2.MaskInput = "nnn.nn";
			this.uneProz2.MaxValue = 100D;
			this.uneProz2.MinValue = 0D;
			this.uneProz2.Name = "uneProz2";
			this.uneProz2.Nullable = true;
			this.uneProz2.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz2.PromptChar = ' ';
			this.uneProz2.Size = new System.Drawing.Size(70, 25);
			this.uneProz2.TabIndex = 7;
			// 
			// uneMenge2
			// 
			this.uneMenge2.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneMenge2.Location = new System.Drawing.Point(86, 48);
			this.uneMenge2.MaxValue = 100;
			this.uneMenge2.MinValue = 0;
			this.uneMenge2.Name = "uneMenge2";
			this.uneMenge2.Nullable = true;
			this.uneMenge2.PromptChar = ' ';
			this.uneMenge2.Size = new System.Drawing.Size(80, 25);
			this.uneMenge2.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always;
			this.uneMenge2.TabIndex = 5;
			// 
			// lblProz2
			// 
			this.lblProz2.AutoSize = true;
			this.lblProz2.Location = new System.Drawing.Point(244, 53);
			this.lblProz2.Name = "lblProz2";
			this.lblProz2.Size = new System.Drawing.Size(87, 16);
			this.lblProz2.TabIndex = 6;
			this.lblProz2.Text = "Prozentwert 2";
			// 
			// lblMenge2
			// 
			this.lblMenge2.AutoSize = true;
			this.lblMenge2.Location = new System.Drawing.Point(20, 53);
			this.lblMenge2.Name = "lblMenge2";
			this.lblMenge2.Size = new System.Drawing.Size(50, 16);
			this.lblMenge2.TabIndex = 4;
			this.lblMenge2.Text = "Menge";
			// 
			// uneProz1
			// 
			this.uneProz1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneProz1.Location = new System.Drawing.Point(377, 19);
			this.uneProz1.MaskInput = "nnn.nn";
			this.uneProz1.MaxValue = 100D;
			this.uneProz1.MinValue = 0D;
			this.uneProz1.Name = "uneProz1";
			this.uneProz1.Nullable = true;
			this.uneProz1.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneProz1.PromptChar = ' ';
			this.uneProz1.Size = new System.Drawing.Size(70, 25);
			this.uneProz1.TabIndex = 3;
			// 
			// uneMenge1
			// 
			this.uneMenge1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
			this.uneMenge1.Location = new System.Drawing.Point(86, 14);
			this.uneMenge1.MaskInput = "nn";
			this.uneMenge1.MaxValue = 100;
			this.uneMenge1.MinValue = 0;
			this.uneMenge1.Name = "uneMenge1";
			this.uneMenge1.PromptChar = ' ';
			this.uneMenge1.Size = new System.Drawing.Size(80, 25);
			this.uneMenge1.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always;
			this.uneMenge1.SpinIncrement = 1;
			this.uneMenge1.SpinWrap = true;
			this.uneMenge1.TabIndex = 1;
			// 
			// lblProz1
			// 
			this.lblProz1.AutoSize = true;
			this.lblProz1.Location = new System.Drawing.Point(244, 19);
			this.lblProz1.Name = "lblProz1";
			this.lblProz1.Size = new System.Drawing.Size(87, 16);
			this.lblProz1.TabIndex = 2;
			this.lblProz1.Text = "Prozentwert 1";
			// 
			// lblMenge1
			// 
			this.lblMenge1.AutoSize = true;
			this.lblMenge1.Location = new System.Drawing.Point(20, 19);
			this.lblMenge1.Name = "lblMenge1";
			this.lblMenge1.Size = new System.Drawing.Size(50, 16);
			this.lblMenge1.TabIndex = 0;
			this.lblMenge1.Text = "Menge";
			// 
			// btnKunde
			// 
			this.btnKunde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnKunde.Location = new System.Drawing.Point(470, 45);
			this.btnKunde.Name = "btnKunde";
			this.btnKunde.Size = new System.Drawing.Size(24, 82);
			this.btnKunde.TabIndex = 4;
			this.btnKunde.Text = "..";
			this.btnKunde.Click += new System.EventHandler(this.btnKunde_Click);
			// 
			// lblKunde
			// 
			this.lblKunde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblKunde.Location = new System.Drawing.Point(23, 44);
			this.lblKunde.Name = "lblKunde";
			this.lblKunde.Size = new System.Drawing.Size(226, 23);
			this.lblKunde.TabIndex = 2;
			this.lblKunde.Text = "Kunde(n):";
			// 
			// lblPersonal
			// 
			this.lblPersonal.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblPersonal.Location = new System.Drawing.Point(23, 133);
			this.lblPersonal.Name = "lblPersonal";
			this.lblPersonal.Size = new System.Drawing.Size(226, 23);
			this.lblPersonal.TabIndex = 5;
			this.lblPersonal.Text = "Personalnummer:";
			// 
			// btnPersonal
			// 
			this.btnPersonal.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPersonal.Location = new System.Drawing.Point(470, 132);
			this.btnPersonal.Name = "btnPersonal";
			this.btnPersonal.Size = new System.Drawing.Size(24, 23);
			this.btnPersonal.TabIndex = 7;
			this.btnPersonal.Text = "...";
			this.btnPersonal.Click += new System.EventHandler(this.btnPersonal_Click);
			// 
			// grpGueltigkeitsdauer
			// 
			this.grpGueltigkeitsdauer.Controls.Add(this.lblGueltigBis);
			this.grpGueltigkeitsdauer.Controls.Add(this.lblGueltigAb);
			this.grpGueltigkeitsdauer.Controls.Add(this.dtpGueltigBis);
			this.grpGueltigkeitsdauer.Controls.Add(this.dtpGueltigAb);
			this.grpGueltigkeitsdauer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.grpGueltigkeitsdauer.Location = new System.Drawing.Point(17, 163);
			this.grpGueltigkeitsdauer.Name = "grpGueltigkeitsdauer";
			this.grpGueltigkeitsdauer.Size = new System.Drawing.Size(477, 100);
			this.grpGueltigkeitsdauer.TabIndex = 8;
			this.grpGueltigkeitsdauer.TabStop = false;
			this.grpGueltigkeitsdauer.Text = "Gültigkeitsdauer einschränken";
			// 
			// lblGueltigBis
			// 
			this.lblGueltigBis.AutoSize = true;
			this.lblGueltigBis.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblGueltigBis.Location = new System.Drawing.Point(366, 28);
			this.lblGueltigBis.Name = "lblGueltigBis";
			this.lblGueltigBis.Size = new System.Drawing.Size(59, 13);
			this.lblGueltigBis.TabIndex = 2;
			this.lblGueltigBis.Text = "Gueltig bis:";
			// 
			// lblGueltigAb
			// 
			this.lblGueltigAb.AutoSize = true;
			this.lblGueltigAb.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblGueltigAb.Location = new System.Drawing.Point(40, 27);
			this.lblGueltigAb.Name = "lblGueltigAb";
			this.lblGueltigAb.Size = new System.Drawing.Size(52, 13);
			this.lblGueltigAb.TabIndex = 0;
			this.lblGueltigAb.Text = "Gültig ab:";
			// 
			// dtpGueltigBis
			// 
			this.dtpGueltigBis.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.dtpGueltigBis.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.dtpGueltigBis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpGueltigBis.Location = new System.Drawing.Point(338, 47);
			this.dtpGueltigBis.MinDate = new System.DateTime(2014, 1, 1, 0, 0, 0, 0);
			this.dtpGueltigBis.Name = "dtpGueltigBis";
			this.dtpGueltigBis.ShowCheckBox = true;
			this.dtpGueltigBis.Size = new System.Drawing.Size(113, 22);
			this.dtpGueltigBis.TabIndex = 3;
			// 
			// dtpGueltigAb
			// 
			this.dtpGueltigAb.CalendarFont = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.dtpGueltigAb.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.dtpGueltigAb.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpGueltigAb.Location = new System.Drawing.Point(27, 47);
			this.dtpGueltigAb.MinDate = new System.DateTime(2014, 1, 1, 0, 0, 0, 0);
			this.dtpGueltigAb.Name = "dtpGueltigAb";
			this.dtpGueltigAb.ShowCheckBox = true;
			this.dtpGueltigAb.Size = new System.Drawing.Size(113, 22);
			this.dtpGueltigAb.TabIndex = 1;
			// 
			// cbMehrfach
			// 
			this.cbMehrfach.AutoSize = true;
			this.cbMehrfach.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbMehrfach.Location = new System.Drawing.Point(19, 33);
			this.cbMehrfach.Name = "cbMehrfach";
			this.cbMehrfach.Size = new System.Drawing.Size(141, 20);
			this.cbMehrfach.TabIndex = 0;
			this.cbMehrfach.Text = "Mehrfach einlösbar";
			this.cbMehrfach.UseVisualStyleBackColor = true;
			// 
			// cbEinzelposition
			// 
			this.cbEinzelposition.AutoSize = true;
			this.cbEinzelposition.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbEinzelposition.Location = new System.Drawing.Point(19, 56);
			this.cbEinzelposition.Name = "cbEinzelposition";
			this.cbEinzelposition.Size = new System.Drawing.Size(238, 20);
			this.cbEinzelposition.TabIndex = 1;
			this.cbEinzelposition.Text = "Einzelpostion anstatt Gesamtbetrag";
			this.cbEinzelposition.UseVisualStyleBackColor = true;
			// 
			// cbRedHIS
			// 
			this.cbRedHIS.AutoSize = true;
			this.cbRedHIS.Enabled = false;
			this.cbRedHIS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbRedHIS.Location = new System.Drawing.Point(266, 33);
			this.cbRedHIS.Name = "cbRedHIS";
			this.cbRedHIS.Size = new System.Drawing.Size(160, 20);
			this.cbRedHIS.TabIndex = 2;
			this.cbRedHIS.Text = "Reduzierungen im HIS";
			this.cbRedHIS.UseVisualStyleBackColor = true;
			// 
			// cbRedKasse
			// 
			this.cbRedKasse.AutoSize = true;
			this.cbRedKasse.Enabled = false;
			this.cbRedKasse.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbRedKasse.Location = new System.Drawing.Point(266, 56);
			this.cbRedKasse.Name = "cbRedKasse";
			this.cbRedKasse.Size = new System.Drawing.Size(200, 20);
			this.cbRedKasse.TabIndex = 3;
			this.cbRedKasse.Text = "Reduzierungen an der Kasse";
			this.cbRedKasse.UseVisualStyleBackColor = true;
			// 
			// lblMinUmsatz
			// 
			this.lblMinUmsatz.AutoSize = true;
			this.lblMinUmsatz.Enabled = false;
			this.lblMinUmsatz.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblMinUmsatz.Location = new System.Drawing.Point(17, 88);
			this.lblMinUmsatz.Name = "lblMinUmsatz";
			this.lblMinUmsatz.Size = new System.Drawing.Size(94, 16);
			this.lblMinUmsatz.TabIndex = 4;
			this.lblMinUmsatz.Text = "Mindesumsatz";
			// 
			// lblMaxUmsatz
			// 
			this.lblMaxUmsatz.AutoSize = true;
			this.lblMaxUmsatz.Enabled = false;
			this.lblMaxUmsatz.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblMaxUmsatz.Location = new System.Drawing.Point(17, 118);
			this.lblMaxUmsatz.Name = "lblMaxUmsatz";
			this.lblMaxUmsatz.Size = new System.Drawing.Size(118, 16);
			this.lblMaxUmsatz.TabIndex = 6;
			this.lblMaxUmsatz.Text = "Maximaler Umsatz";
			// 
			// comboBoxReduzierungNurAuf
			// 
			this.comboBoxReduzierungNurAuf.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.comboBoxReduzierungNurAuf.FormattingEnabled = true;
			this.comboBoxReduzierungNurAuf.Items.AddRange(new object[] {
			"VK Ist",
			"VK Aktiv",
			"VK Soll"});
			this.comboBoxReduzierungNurAuf.Location = new System.Drawing.Point(376, 82);
			this.comboBoxReduzierungNurAuf.Name = "comboBoxReduzierungNurAuf";
			this.comboBoxReduzierungNurAuf.Size = new System.Drawing.Size(75, 24);
			this.comboBoxReduzierungNurAuf.TabIndex = 9;
			// 
			// lblReduzierungNurAuf
			// 
			this.lblReduzierungNurAuf.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblReduzierungNurAuf.Location = new System.Drawing.Point(238, 89);
			this.lblReduzierungNurAuf.Name = "lblReduzierungNurAuf";
			this.lblReduzierungNurAuf.Size = new System.Drawing.Size(136, 23);
			this.lblReduzierungNurAuf.TabIndex = 8;
			this.lblReduzierungNurAuf.Text = "Reduzierung nur auf ";
			// 
			// lblReduzierungsgrund
			// 
			this.lblReduzierungsgrund.Enabled = false;
			this.lblReduzierungsgrund.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblReduzierungsgrund.Location = new System.Drawing.Point(238, 118);
			this.lblReduzierungsgrund.Name = "lblReduzierungsgrund";
			this.lblReduzierungsgrund.Size = new System.Drawing.Size(132, 23);
			this.lblReduzierungsgrund.TabIndex = 10;
			this.lblReduzierungsgrund.Text = "Reduzierungsgrund";
			// 
			// comboBoxReduzierungsgrund
			// 
			this.comboBoxReduzierungsgrund.Enabled = false;
			this.comboBoxReduzierungsgrund.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.comboBoxReduzierungsgrund.FormattingEnabled = true;
			this.comboBoxReduzierungsgrund.Items.AddRange(new object[] {
			"-"});
			this.comboBoxReduzierungsgrund.Location = new System.Drawing.Point(376, 110);
			this.comboBoxReduzierungsgrund.Name = "comboBoxReduzierungsgrund";
			this.comboBoxReduzierungsgrund.Size = new System.Drawing.Size(75, 24);
			this.comboBoxReduzierungsgrund.TabIndex = 11;
			// 
			// btnAbbrechen
			// 
			this.btnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnAbbrechen.Location = new System.Drawing.Point(393, 655);
			this.btnAbbrechen.Name = "btnAbbrechen";
			this.btnAbbrechen.Size = new System.Drawing.Size(104, 45);
			this.btnAbbrechen.TabIndex = 0;
			this.btnAbbrechen.Text = "Abbrechen";
			this.btnAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(283, 655);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(104, 45);
			this.btnOK.TabIndex = 12;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// grpParameter
			// 
			this.grpParameter.Controls.Add(this.uneMaxUmsatz);
			this.grpParameter.Controls.Add(this.uneMinUmsatz);
			this.grpParameter.Controls.Add(this.cbMehrfach);
			this.grpParameter.Controls.Add(this.cbEinzelposition);
			this.grpParameter.Controls.Add(this.cbRedHIS);
			this.grpParameter.Controls.Add(this.lblReduzierungsgrund);
			this.grpParameter.Controls.Add(this.cbRedKasse);
			this.grpParameter.Controls.Add(this.comboBoxReduzierungsgrund);
			this.grpParameter.Controls.Add(this.lblMinUmsatz);
			this.grpParameter.Controls.Add(this.lblReduzierungNurAuf);
			this.grpParameter.Controls.Add(this.lblMaxUmsatz);
			this.grpParameter.Controls.Add(this.comboBoxReduzierungNurAuf);
			this.grpParameter.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.grpParameter.Location = new System.Drawing.Point(17, 494);
			this.grpParameter.Name = "grpParameter";
			this.grpParameter.Size = new System.Drawing.Size(481, 155);
			this.grpParameter.TabIndex = 11;
			this.grpParameter.TabStop = false;
			this.grpParameter.Text = "Parameter ";
			// 
			// uneMaxUmsatz
			// 
			this.uneMaxUmsatz.Enabled = false;
			this.uneMaxUmsatz.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.uneMaxUmsatz.Location = new System.Drawing.Point(144, 116);
			this.uneMaxUmsatz.MaskInput = "nnnn.nn";
			this.uneMaxUmsatz.MaxValue = 10000D;
			this.uneMaxUmsatz.MinValue = 0;
			this.uneMaxUmsatz.Name = "uneMaxUmsatz";
			this.uneMaxUmsatz.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneMaxUmsatz.PromptChar = ' ';
			this.uneMaxUmsatz.Size = new System.Drawing.Size(70, 25);
			this.uneMaxUmsatz.TabIndex = 7;
			// 
			// uneMinUmsatz
			// 
			this.uneMinUmsatz.Enabled = false;
			this.uneMinUmsatz.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.uneMinUmsatz.Location = new System.Drawing.Point(144, 88);
			this.uneMinUmsatz.MaskInput = "nnnn.nn";
			this.uneMinUmsatz.MaxValue = 10000D;
			this.uneMinUmsatz.MinValue = 0;
			this.uneMinUmsatz.Name = "uneMinUmsatz";
			this.uneMinUmsatz.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double;
			this.uneMinUmsatz.PromptChar = ' ';
			this.uneMinUmsatz.Size = new System.Drawing.Size(70, 25);
			this.uneMinUmsatz.TabIndex = 5;
			// 
			// lbKunde
			// 
			this.lbKunde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbKunde.FormattingEnabled = true;
			this.lbKunde.ItemHeight = 16;
			this.lbKunde.Location = new System.Drawing.Point(255, 45);
			this.lbKunde.Name = "lbKunde";
			this.lbKunde.Size = new System.Drawing.Size(211, 84);
			this.lbKunde.TabIndex = 3;
			this.lbKunde.MouseClick += new System.Windows.Forms.MouseEventHandler(this.lbKunde_MouseClick);
			this.lbKunde.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lbKunde_MouseDown);
			// 
			// lbPersonal
			// 
			this.lbPersonal.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbPersonal.FormattingEnabled = true;
			this.lbPersonal.ItemHeight = 16;
			this.lbPersonal.Location = new System.Drawing.Point(255, 133);
			this.lbPersonal.Name = "lbPersonal";
			this.lbPersonal.Size = new System.Drawing.Size(211, 20);
			this.lbPersonal.TabIndex = 13;
			// 
			// btnNachdrucken
			// 
			this.btnNachdrucken.Location = new System.Drawing.Point(17, 655);
			this.btnNachdrucken.Name = "btnNachdrucken";
			this.btnNachdrucken.Size = new System.Drawing.Size(140, 45);
			this.btnNachdrucken.TabIndex = 14;
			this.btnNachdrucken.Text = "Aktion nachrucken";
			this.btnNachdrucken.Click += new System.EventHandler(this.btnNachdrucken_Click);
			// 
			// frmProzentnachlassErstellen
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(514, 703);
			this.Controls.Add(this.btnNachdrucken);
			this.Controls.Add(this.lbPersonal);
			this.Controls.Add(this.lbKunde);
			this.Controls.Add(this.grpParameter);
			this.Controls.Add(this.btnAbbrechen);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.grpGueltigkeitsdauer);
			this.Controls.Add(this.lblPersonal);
			this.Controls.Add(this.btnPersonal);
			this.Controls.Add(this.lblKunde);
			this.Controls.Add(this.btnKunde);
			this.Controls.Add(this.tabControlProz);
			this.Controls.Add(this.lblAktion);
			this.Controls.Add(this.txtAktion);
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Name = "frmProzentnachlassErstellen";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Prozentnachlass erstellen für Aktions-ID ";
			this.Load += new System.EventHandler(this.frmProzentnachlassErstellen_Load);
			((System.ComponentModel.ISupportInitialize)(this.txtAktion)).EndInit();
			this.tabControlProz.ResumeLayout(false);
			this.tabPageEinzel.ResumeLayout(false);
			this.tabPageEinzel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneProz)).EndInit();
			this.tabPageSet.ResumeLayout(false);
			this.tabPageSet.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneProz5)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge5)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneProz1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMenge1)).EndInit();
			this.grpGueltigkeitsdauer.ResumeLayout(false);
			this.grpGueltigkeitsdauer.PerformLayout();
			this.grpParameter.ResumeLayout(false);
			this.grpParameter.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.uneMaxUmsatz)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uneMinUmsatz)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
