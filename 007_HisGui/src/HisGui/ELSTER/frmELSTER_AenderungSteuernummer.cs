/*
 * Shows one firm's new and old ELSTER tax numbers side by side and lets the user set the date from
 * which the new number applies, while the old number's end date is kept at the day before. The
 * caller's AI_ELSTER_AenderungStNr fills the display on Load, and only its DatumAb is written
 * back, by schreibeDaten. In navigation mode the form is one step of a sequence: Previous and Next
 * close with DialogResult.Retry, and DirectionPrevious tells the caller which way to go. OK closes
 * with OK, and Abbrechen closes with Cancel. Edits are tracked by m_bDatenAenderung, which storing
 * clears, while DatenSpeicherung reports whether anything was stored at all.
 */
using System;
using System.Windows.Forms;
using MiroRo.Misc;
using MiroRo.ELSTER;

namespace HisGui.ELSTER
{
    public partial class frmELSTER_AenderungSteuernummer : HISForm.AI_Form
    {
        /// <summary>
        /// Set only at the end of Load, so that filling txtGueltigAb there does not count as a user
        /// edit and does not enable the buttons.
        /// </summary>
        private bool m_bGeladen = false;
        /// <summary>
        /// Held by reference together with the caller, so a stored DatumAb stays in the caller's
        /// object even if the form is later cancelled.
        /// </summary>
        private AI_ELSTER_AenderungStNr m_oAenderungStNr = null;
        /// <summary>
        /// Read by the caller after a Retry result: true for Previous, false for Next.
        /// </summary>
        private bool m_bDirectionPrevious = false;
        /// <summary>
        /// Load reads this value once, so setShowNavigationButtons must be called before the form
        /// is shown.
        /// </summary>
        private bool m_bShowNavigationButtons = true;
        /// <summary>
        /// True when the date was edited after the last store; drives the unsaved-change prompts
        /// and the button state.
        /// </summary>
        private bool m_bDatenAenderung = false;
        private bool m_bDatenSpeicherung = false;
        #region Konstruktor/Destruktor

        public frmELSTER_AenderungSteuernummer(ref AI_ELSTER_AenderungStNr oAenderungStNr)
        {
            InitializeComponent();

            m_oAenderungStNr = oAenderungStNr;
        }


        public void setShowNavigationButtons(bool bShowNavigationButtons)
        {
            m_bShowNavigationButtons = bShowNavigationButtons;
        }

        public bool DirectionPrevious { get { return m_bDirectionPrevious; } }
        public bool DatenSpeicherung { get { return m_bDatenSpeicherung; } }

        #endregion

        #region Events

        private void frmELSTER_AenderungSteuernummer_Load(object sender, EventArgs e)
        {
            this.Text += " / Firma " + m_oAenderungStNr.FirmaNr;
            lblELSTERStNrNEU.Text = m_oAenderungStNr.ELSTERStNr_NEU;
            txtAllgAngabenNEU.Text = m_oAenderungStNr.AllgAngaben_NEU.getInfoText().Trim();
            txtGueltigAb.Text = m_oAenderungStNr.getDatumAbDE();

            lblELSTERStNrALT.Text = m_oAenderungStNr.ELSTERStNr_ALT;
            txtAllgAngabenALT.Text = m_oAenderungStNr.AllgAngaben_ALT.getInfoText().Trim();
            txtGueltigBis.Text = m_oAenderungStNr.getDatumBisDE();

            btnPrevious.Visible = m_bShowNavigationButtons;
            btnNext.Visible = m_bShowNavigationButtons;
            btnUebernehmen.Visible = m_bShowNavigationButtons;

            // Without navigation, OK is usable at once, so the shown date can be accepted
            // unchanged; in navigation mode OK waits for an edit.
            btnOK.Enabled = !m_bShowNavigationButtons;

            m_bGeladen = true;
        }

        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            // The prompt appears only in navigation mode; without navigation, unsaved edits are
            // dropped without asking.
            if (m_bShowNavigationButtons && m_bDatenAenderung &&
                MessageBox.Show("Es gibt nicht übernommene Änderungen! Möchten Sie das Fenster trotzdem schließen?" +
                                "\r\n\r\nDie nicht übernommene Änderungen gehen dann verloren!",
                                "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
            {
                return;
            }

            // Fenster schließen
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void btnUebernehmen_Click(object sender, EventArgs e)
        {
            if (pruefeEingaben())
            {
                schreibeDaten();
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Short-circuit evaluation means storing happens only after validation passes, and the
            // form closes only if both succeed.
            if (pruefeEingaben() && schreibeDaten())
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (m_bDatenAenderung &&
                MessageBox.Show("Es gibt nicht übernommene Änderungen! Möchten Sie trotzdem auf die vorherige Firma wechseln?" +
                                "\r\n\r\nDie nicht übernommene Änderungen gehen dann verloren!",
                                "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
            {
                return;
            }

            m_bDirectionPrevious = true;
            DialogResult = DialogResult.Retry;
            Close();
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            if (m_bDatenAenderung &&
                MessageBox.Show("Es gibt nicht übernommene Änderungen! Möchten Sie trotzdem auf die nächste Firma wechseln?" +
                                "\r\n\r\nDie nicht übernommene Änderungen gehen dann verloren!",
                                "ACHTUNG", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
            {
                return;
            }

            m_bDirectionPrevious = false;
            DialogResult = DialogResult.Retry;
            Close();
        }

        #region Änderung FEdit Geändert

        /// <summary>
        /// Keeps the old number's end date one day before the new start date as the user types.
        /// </summary>
        private void txtGueltigAb_TextChanged(object sender, EventArgs e)
        {
            if (m_bGeladen)
            {
                this.m_bDatenAenderung = true;

                btnUebernehmen.Enabled = m_bDatenAenderung;
                btnOK.Enabled = m_bDatenAenderung;

                string strGueltigBis = "";
                string strDatum = MiroRo.Misc.AI_GlobaleFunktionenCS.checkDatumDE(txtGueltigAb.Text);
                if (strDatum != string.Empty)
                {

                    DateTime dtGueltigAb = DateTime.MinValue;
                    // The MinValue check keeps AddDays(-1) from going out of range. For example,
                    // 01.03 gives 28.02 or 29.02 depending on the year, and incomplete input
                    // leaves the field empty.
                    if (MiroRo.Misc.AI_GlobaleFunktionenCS.DatumDE2DateTime(strDatum, out dtGueltigAb) && dtGueltigAb > System.DateTime.MinValue)
            {
                        strGueltigBis = dtGueltigAb.AddDays(-1).ToString("dd.MM.yyyy");
            }
                }
                txtGueltigBis.Text = strGueltigBis;
            }
        }

        #endregion
        #endregion

        #region private Methoden

        private bool pruefeEingaben()
        {
            string strNow = AI_ELSTER_Settings.getELSTERNowDatumISO(false);

            string strEingabeDatum = AI_GlobaleFunktionenCS.checkDatumDE(this.txtGueltigAb.Text);
            if (strEingabeDatum == string.Empty)
            {
                MessageBox.Show("Eingabe für \"" + lblLabelGueltigAb.Text + "\" ist ungültig.\r\n" +
                                "Bitte geben Sie ein gültiges Datum im Format TT.MM.JJJJ ein!");
                this.txtGueltigAb.Focus();
                return false;
            }
            // This is a plain string comparison, so it orders correctly only because both sides
            // use the same year-first form.
            if (string.Compare(AI_GlobaleFunktionenCS.DatumDE2ISO(strEingabeDatum), strNow) > 0)
            {
                MessageBox.Show("Eingabe für \"" + lblLabelGueltigAb.Text + "\" ist ungültig.\r\n" +
                                "Das Datum darf nicht in der Zukunft liegen.\r\n" +
                                "Bitte geben Sie ein gültiges Datum im Format TT.MM.JJJJ ein!");
                this.txtGueltigAb.Focus();
                return false;
            }
            // Writes the normalised date back, which fires TextChanged and sets the change flag
            // again; schreibeDaten clears it right after.
            txtGueltigAb.Text = strEingabeDatum;

            return true;
        }

        /// <summary>
        /// The parse result is ignored, so this must run only after pruefeEingaben has accepted the
        /// text. It always returns true and disables both buttons until the next edit.
        /// </summary>
        private bool schreibeDaten()
        {
            DateTime dtGueltigAb = DateTime.MinValue;
            AI_GlobaleFunktionenCS.DatumDE2DateTime(txtGueltigAb.Text, out dtGueltigAb);

            m_oAenderungStNr.DatumAb = dtGueltigAb;
            m_bDatenSpeicherung = true;
            m_bDatenAenderung = false;
            btnUebernehmen.Enabled = m_bDatenAenderung;
            btnOK.Enabled = m_bDatenAenderung;

            return true;
        }
        #endregion
    }
}
