/*
 * Sets a decommissioning date and reason on a batch of selected registers in one step. On load the
 * date box is prefilled and AuswahlListe opens the register selection, filling the list box with
 * one aligned text line per register; if the list stays empty, the form closes at once. The list
 * box text is the only store of the selection: getAuswahlListeBox cuts the leading m_iLenKasseNr
 * characters of each line back into register numbers, both for reselection and for saving. OK
 * validates the date and reason, asks for confirmation and writes both values to every listed
 * register.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using MiroRo.Basisdaten;
using MiroRo.ELSTER;
using MiroRo.Misc;

namespace HisGui.ELSTER
{
    public partial class frmELSTER_AusserbetriebnahmeStapel : HISForm.AI_Form
    {
        /// <summary>
        /// Width of the register number at the start of each list line; getAuswahlListeBox cuts
        /// exactly this many characters, so it must match the numbers AuswahlListe writes first.
        /// </summary>
        int m_iLenKasseNr = 3;

        public frmELSTER_AusserbetriebnahmeStapel()
        {
            InitializeComponent();
        }

        private void frmELSTER_AusserbetriebnahmedatumStapel_Load(object sender, EventArgs e)
        {
            // The first day of the current month minus one day gives the last day of the previous
            // month, e.g. any day in March yields the last day of February, 28 or 29 by year.
            txtAusserbetriebnahmeDatum.Text = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).AddDays(-1).ToString("dd.MM.yyyy");

            List<string> listAuswahl = new List<string>();
            AuswahlListe(ref listAuswahl, ref lbAuswahlKassen);
            // Covers both a selection that returned false (the box keeps its designer state, which
            // has no items) and one that returned no registers; either way the form closes.
            if (lbAuswahlKassen.Items.Count == 0)
            {
                MessageBox.Show("Es gibt keine meldepflichtigen Kassen, für die nicht bereits ein Außerbetriebnahmedatum eingetragen ist.\r\n\r\nFunktion wird beendet!\r\n", Text);
                txtAusserbetriebnahmeDatum.Focus();
                Close();
            }
        }

        /// <summary>
        /// Runs the register selection in the mode for reporting-duty registers without a
        /// decommissioning date. Only when it returns true is lbListBox cleared and refilled; on
        /// false the box keeps its previous lines. Returns the selection result.
        /// </summary>
        public bool AuswahlListe(ref List<string> listAuswahl, ref ListBox lbListBox, bool bShowDialog = true)
        {
            bool bOK = false;

            bOK = globaleFunktionen.AuswahlKassen(ref listAuswahl, globaleFunktionen.EAuswahlKassenModus.NurMeldepflichtigFuerAusserbetriebnahme, bShowDialog);
            if (bOK == true)
            {
                string sZeile;
                string sName;
                string sFiliale;
                int	   iLenTrennNameNr = 0;
                int iNr;
                lbListBox.Items.Clear();
                foreach (string sKasse in listAuswahl)
                {
                    using (AI_Kasse mdlKasse = AI_Kasse.getObject(sKasse))
                    {
                        // Each line is the number, a space, the name (or "Kasse" plus the number
                        // when the name is blank), then the branch part.
                        sZeile      = sKasse + " ";
                        sName       = mdlKasse.getName().Trim();
                        sZeile     += (sName != string.Empty ? sName : "Kasse " + sKasse);
                        // Tracks the longest number-and-name prefix before the branch part is
                        // added, for column alignment below.
                        iLenTrennNameNr = Math.Max(iLenTrennNameNr, sZeile.Length);
                        sFiliale    = mdlKasse.getFiliale().Trim();
                        // Added even when the branch is empty, so every line contains " / Fil";
                        // without it IndexOf below would return -1 and Substring would throw.
                        sZeile     += " / Fil " + sFiliale;
                        if (sFiliale != string.Empty)
                        {
                            using (AI_Filiale mdlFiliale = AI_Filiale.getObject(sFiliale))
                            {
                                if (mdlFiliale.istGueltig())
                                {
                                    sZeile += " " + mdlFiliale.getKurz().Trim();
                                }
                            }
                        }
                        lbListBox.Items.Add(sZeile);
                    }
                }

                // Pads each prefix to the longest width; with the fixed-width list font the branch
                // parts line up, e.g. "001 Bar" (7) next to "002 Theke Nord" (14) gains 7 spaces.
                for (int i=0; i<lbListBox.Items.Count; i++)
                {
                    sZeile = lbListBox.Items[i].ToString();
                    iNr = sZeile.IndexOf(" / Fil");
                    sZeile = sZeile.Substring(0, iNr).PadRight(iLenTrennNameNr) + sZeile.Substring(iNr);
                    lbListBox.Items[i] = sZeile;
                }
            }

            return bOK;
        }

        /// <summary>
        /// Returns the first iLenAuswahl characters of each line; lines no longer than that are
        /// skipped.
        /// </summary>
        private List<string> getAuswahlListeBox(ref ListBox lbListBox, int iLenAuswahl)
        {
            List<string> listAuswahl = new List<string>();
            foreach (string sZeile in lbListBox.Items)
            {
                if (sZeile.Length > iLenAuswahl)
                {
                    listAuswahl.Add(sZeile.Substring(0, iLenAuswahl));
                }
            }
            return listAuswahl;
        }

        private void btnAuswahlKassen_Click(object sender, EventArgs e)
        {
            // The current lines become the selection passed in; if the call returns false, the
            // list stays as it was.
            List<string> listAuswahl = getAuswahlListeBox(ref lbAuswahlKassen, m_iLenKasseNr);
            AuswahlListe(ref listAuswahl, ref lbAuswahlKassen);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Checks run in order: selection, empty date, date format, future date, reason,
            // confirmation; each failure returns before any register is changed.
            if ((lbAuswahlKassen.Items.Count == 0))
            {
                MessageBox.Show("Es sind keine Kassen ausgewählt!\r\nBitte wählen Sie die Kassen aus, für die das Außerbetriebnahmedatum gesetzt werden soll.");
                return;
            }
            else if (txtAusserbetriebnahmeDatum.Text.Trim() == string.Empty)
            {
                MessageBox.Show("Eingabe für \"" + lblLabelAusserbetriebnahmeDatum.Text + "\" ist ungültig.\r\nBitte geben Sie ein gültiges Datum im Format TT.MM.JJJJ ein!");
                txtAusserbetriebnahmeDatum.Focus();
                return;
            }

            string sDatumDE = AI_GlobaleFunktionenCS.checkDatumDE(txtAusserbetriebnahmeDatum.Text.Trim());

            // An empty result is treated as invalid; otherwise the returned form replaces the
            // typed text when it differs.
            if (sDatumDE == string.Empty)
            {
                MessageBox.Show("Eingabe für \"" + lblLabelAusserbetriebnahmeDatum.Text + "\" ist ungültig.\r\nBitte geben Sie ein gültiges Datum im Format TT.MM.JJJJ ein!");
                txtAusserbetriebnahmeDatum.Focus();
                return;
            }
            else if (sDatumDE != txtAusserbetriebnahmeDatum.Text)
            {
                txtAusserbetriebnahmeDatum.Text = sDatumDE;
            }

            string sISONow          = AI_ELSTER_Settings.getELSTERNowDatumISO(false);
            string sISO             = AI_GlobaleFunktionenCS.DatumDE2ISO(txtAusserbetriebnahmeDatum.Text.Trim());
            
            // ISO date strings of the same format compare in date order, so a positive result
            // means a date after the ELSTER current date; today itself is accepted.
            if (String.Compare(sISO, sISONow) > 0)
            {
                MessageBox.Show("Eingabe für \"" + lblLabelAusserbetriebnahmeDatum.Text + "\" ist ungültig.\r\nDas Datum darf nicht in der Zukunft liegen.\r\nBitte geben Sie ein gültiges Datum im Format TT.MM.JJJJ ein!");
                txtAusserbetriebnahmeDatum.Focus();
                return;
            }

            // Trimmed text is written back so the confirmation and the stored reason use the same
            // value.
            txtAusserbetriebnahmeGrund.Text = txtAusserbetriebnahmeGrund.Text.Trim();

            if (txtAusserbetriebnahmeGrund.Text == string.Empty)
            {
                MessageBox.Show("Bitte geben Sie den Grund für die Außerbetriebnahme (z.B. Systemwechsel oder Geschäftsaufgabe) ein!");
                txtAusserbetriebnahmeGrund.Focus();
                return;
            }

            if(MessageBox.Show("Soll für die ausgewählten Kassen die Außerbetriebnahme mit folgenden Daten eingetragen werden?\r\n\r\nDatum: " + txtAusserbetriebnahmeDatum .Text + "\r\nGrund: " + txtAusserbetriebnahmeGrund.Text + "\r\n", this.Text, MessageBoxButtons.YesNo) != DialogResult.Yes)
            {
                return;
            }

            // Numbers are rebuilt from the displayed lines, so exactly the listed registers are
            // updated.
            List<string> auswahl = getAuswahlListeBox(ref lbAuswahlKassen, m_iLenKasseNr);
            foreach (string sKasse in auswahl)
            {
                using (AI_Kasse mdlKasse = AI_Kasse.getObject(sKasse))
                {
                    // Each register gets the same ISO date and reason; its object is disposed
                    // after the two setters.
                    mdlKasse.setAusserbetriebnahmeDatumISO(sISO);
                    mdlKasse.setAusserbetriebnahmeGrund(txtAusserbetriebnahmeGrund.Text);
                }
            }

            // Only stores the data; the notice tells the user that reporting requires a separate
            // export.
            MessageBox.Show("Funktion beendet!\r\n\r\nUm die Außerbetriebnahme an das Finanzamt zu melden, müssen Sie noch einen Delta-Export durchführen und die dabei erzeugten XML-Dateien Dateien in \"Mein ELSTER\" importierten und von dort versenden.\r\n", Text);

            // OK marks a completed save; the cancel button sets Cancel instead.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
