/*
 * Shows a dialog of sales posting options that are read from an INI file through
 * AI_BackOfficeSettings when the form loads and written back on OK only when the caller allows
 * writing. Constructor flags decide which of the three error-posting checkboxes are visible, but
 * hidden boxes still get their INI values. After the dialog closes, the caller reads the choices
 * through the read-only properties, whether or not anything was written.
 */
using System;
using System.Windows.Forms;
using MiroRo.BackOffice;
using Infragistics.Win.UltraWinGrid;

using HISForm;
using HisGui;

namespace HisGui.BackOffice {
	public partial class frmVerbuchungOptionenVK : AI_Form {
		private AI_BackOfficeSettings m_BackOfficeSettings;
		private Boolean m_bWrite;
		private Boolean m_bOptionenVerkauf;
		private Boolean m_bOptionenRuecknahme;
		private Boolean m_bOptionenReklamation;
		
		
		/// <summary>
		/// The INI is only read in the Load handler, so until the form has loaded, the properties
		/// return the designer defaults, not the stored settings.
		/// </summary>
		public frmVerbuchungOptionenVK(string strIniDatei, Boolean bWrite, Boolean bOptionenVerkauf, Boolean bOptionenRuecknahme, Boolean bOptionenReklamation) : base() {
			InitializeComponent();
			m_BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
			m_bWrite = bWrite;
			m_bOptionenVerkauf = bOptionenVerkauf;
			m_bOptionenRuecknahme = bOptionenRuecknahme;
			m_bOptionenReklamation = bOptionenReklamation;
		}
		
		private void frmVerbuchungOptionenVK_Load(object sender, EventArgs e) {

			m_BackOfficeSettings.leseINI();
			chkFehlerhafteVerkaeufeBuchen.Checked = m_BackOfficeSettings.VK_FehlerhafteVerkaeufeBuchen;
			chkFehlerhafteVerkaeufeBuchen.Visible = m_bOptionenVerkauf;
			chkFehlerhafteRuecknahmenBuchen.Checked = m_BackOfficeSettings.VK_FehlerhafteRuecknahmenBuchen;
			chkFehlerhafteRuecknahmenBuchen.Visible = m_bOptionenRuecknahme;
			chkFehlerhafteReklamationenBuchen.Checked = m_BackOfficeSettings.VK_FehlerhafteReklamationenBuchen;
			chkFehlerhafteReklamationenBuchen.Visible = m_bOptionenReklamation;
			chkMonatsabschlussBeachten.Checked = m_BackOfficeSettings.VK_MonatsabschlussBeachten;
			// VK_FehlerBuchen sets both the checked state and whether the box is enabled. For
			// example, 5 gives a checked, enabled box, while 0 or less gives an unchecked,
			// disabled one, so the limit can be switched off here but never on.
			chkBuchungsgrenzeBeachten.Checked = (m_BackOfficeSettings.VK_FehlerBuchen > 0);
			chkBuchungsgrenzeBeachten.Enabled = (m_BackOfficeSettings.VK_FehlerBuchen > 0);
		}

		private void btnOK_Click(object sender, EventArgs e) {
			
			// With m_bWrite false, nothing is saved, yet the result is still OK and the properties
			// still return the user's choices.
			if (m_bWrite) {
				m_BackOfficeSettings.VK_FehlerhafteVerkaeufeBuchen = chkFehlerhafteVerkaeufeBuchen.Checked;
				m_BackOfficeSettings.VK_FehlerhafteRuecknahmenBuchen = chkFehlerhafteRuecknahmenBuchen.Checked;
				m_BackOfficeSettings.VK_FehlerhafteReklamationenBuchen = chkFehlerhafteReklamationenBuchen.Checked;
				m_BackOfficeSettings.VK_MonatsabschlussBeachten = chkMonatsabschlussBeachten.Checked;
				
				// Unchecking Buchungsgrenze clears VK_FehlerBuchen, so on the next load the
				// Buchungsgrenze box comes up unchecked and disabled.
				if (!chkBuchungsgrenzeBeachten.Checked) {
					m_BackOfficeSettings.VK_FehlerBuchen = 0;
				}
				
				m_BackOfficeSettings.schreibeINI();
			}
			
      DialogResult = DialogResult.OK;
      Close();
		}
    
    private void btnAbbruch_Click(object sender, EventArgs e) {
      DialogResult = DialogResult.Cancel;
      Close();
    }			
			
		public Boolean FehlerhafteVerkaeufeBuchen {
			get { return chkFehlerhafteVerkaeufeBuchen.Checked; }
		}
		
		public Boolean FehlerhafteRuecknahmenBuchen {
			get { return chkFehlerhafteRuecknahmenBuchen.Checked; }
		}
		
		public Boolean FehlerhafteReklamationenBuchen {
			get { return chkFehlerhafteReklamationenBuchen.Checked; }
		}
		
		public Boolean MonatsabschlussBeachten {
			get { return chkMonatsabschlussBeachten.Checked; }
		}
		
		public Boolean BuchungsgrenzeBeachten {
			get { return chkBuchungsgrenzeBeachten.Checked; }
		}
	}
}
