/*
 * Lets the user edit an AI_BackOfficeFilter held by the form, working on the object passed to the
 * constructor. Load copies the filter's flags, branch list and from/to timestamps into the
 * controls. OK copies them back, building each timestamp from a separate date picker and time
 * picker. Cancel only closes, so the filter keeps its previous values. The checkbox handlers show
 * or hide each group of inputs, and the branch button fills the text box through
 * AI_Selektiere.SelektiereFiliale.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;


using MiroRo.BackOffice;

namespace HisGui.BackOffice
{
    /// <summary>
    /// Dieses Fenster dient der Einstellung des Filters für den Belegexport
    /// </summary>
    public partial class frmBackOfficeFilter : HISForm.AI_Form
    {
        /// <summary>
        /// The filter being edited; Load reads it and btnOK_Click writes to it, so a constructor
        /// that sets it must be used before the form is shown.
        /// </summary>
        private MiroRo.BackOffice.AI_BackOfficeFilter m_BackOfficeFilter;
        /// <summary>
        /// When true, the branch selection is locked: the "..." button stays hidden, and the branch
        /// checkbox and text box are disabled once chkFilialauswahl_CheckedChanged has run.
        /// </summary>
        private bool m_bFilialmodus = false;
        /// <summary>
        /// Sets Enabled on both status checkboxes in Load, so false shows the stored status but
        /// lets nobody change it.
        /// </summary>
        private bool m_bStatusAuswahl = true;

        #region Konstruktoren

        /// <summary>
        /// Konstruktor ohne Parameterübergabe
        /// </summary>
        public frmBackOfficeFilter()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Konstruktor mit Parameterübergabe
        /// </summary>
        /// <param name="BackOfficeFilter">Filterklasse, die für den Belegexport verwendet wird</param>
        public frmBackOfficeFilter(ref MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter)
            : this()
        {
            // The stored reference is the target that btnOK_Click writes into when the user
            // confirms.
            m_BackOfficeFilter = BackOfficeFilter;
        }

        /// <summary>
        /// Konstruktor mit Parameterübergabe
        /// </summary>
        /// <param name="BackOfficeFilter">Filterklasse, die für den Belegexport verwendet wird</param>
        /// <param name="bFilialmodus">Definiert, ob das Fenster im Filialmodus kontrolliert wird</param>
        public frmBackOfficeFilter(ref MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, bool bFilialmodus)
            : this(ref BackOfficeFilter)
        {
            // Read only in chkFilialauswahl_CheckedChanged.
            m_bFilialmodus = bFilialmodus;
        }

        /// <summary>
        /// Konstruktor mit Parameterübergabe
        /// </summary>
        /// <param name="BackOfficeFilter">Filterklasse, die für den Belegexport verwendet wird</param>
        /// <param name="bFilialmodus">Definiert, ob das Fenster im Filialmodus kontrolliert wird</param>
        /// <param name="bStatusAuswahl">Definiert, ob die Status in der Filialmaske auswählbar sein sollen</param>
        public frmBackOfficeFilter(ref MiroRo.BackOffice.AI_BackOfficeFilter BackOfficeFilter, bool bFilialmodus, bool bStatusAuswahl)
            : this(ref BackOfficeFilter, bFilialmodus)
        {
            // Applied at the end of Load.
            m_bStatusAuswahl = bStatusAuswahl;
        }

        #endregion

        /// <summary>
        /// Setting a checkbox's Checked here raises its CheckedChanged handler only if the value
        /// differs from the designer default; that is how the hidden "von"/"bis" labels become
        /// visible for an active date range.
        /// </summary>
        private void frmBackOfficeFilter_Load(object sender, EventArgs e)
        {
            //Filter aus Klasse ins Fenster laden und ggf. Datumsfelder sichtbar machen
            chkStatusUngebucht.Checked = m_BackOfficeFilter.m_bStatusUngebucht;
            chkStatusGebucht.Checked = m_BackOfficeFilter.m_bStatusGebucht;

            // The designer default is unchecked, so a stored true runs
            // chkFilialauswahl_CheckedChanged and shows the text box; a stored false leaves the
            // text box and button hidden.
            chkFilialauswahl.Checked = m_BackOfficeFilter.m_bFilialauswahl;
            string strFilialen = "";
            // Joins the branch numbers with commas, e.g. ["12","7"] becomes "12,7"; an empty list
            // gives "" after TrimEnd.
            foreach (string item in m_BackOfficeFilter.m_listFilialen)
            {
                strFilialen += item + ",";
            }
            strFilialen = strFilialen.TrimEnd(',');
            txtFilialauswahl.Text = strFilialen;

            // The date picker and the time picker of each range get the same stored value; one
            // shows its date part and the other its time part, and btnOK_Click recombines them.
            chkVorgangDatum.Checked = m_BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatum_Von.Value = m_BackOfficeFilter.m_dtVorgangDatumZeitVon;
            dtpVorgangDatum_Von.Visible = m_BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatumZeit_Von.Value = m_BackOfficeFilter.m_dtVorgangDatumZeitVon;
            dtpVorgangDatumZeit_Von.Visible = m_BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatum_Bis.Value = m_BackOfficeFilter.m_dtVorgangDatumZeitBis;
            dtpVorgangDatum_Bis.Visible = m_BackOfficeFilter.m_bVorgangDatum;
            dtpVorgangDatumZeit_Bis.Value = m_BackOfficeFilter.m_dtVorgangDatumZeitBis;
            dtpVorgangDatumZeit_Bis.Visible = m_BackOfficeFilter.m_bVorgangDatum;

            chkBuchungDatum.Checked = m_BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatum_Von.Value = m_BackOfficeFilter.m_dtBuchungDatumZeitVon;
            dtpBuchungDatum_Von.Visible = m_BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatumZeit_Von.Value = m_BackOfficeFilter.m_dtBuchungDatumZeitVon;
            dtpBuchungDatumZeit_Von.Visible = m_BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatum_Bis.Value = m_BackOfficeFilter.m_dtBuchungDatumZeitBis;
            dtpBuchungDatum_Bis.Visible = m_BackOfficeFilter.m_bBuchungDatum;
            dtpBuchungDatumZeit_Bis.Value = m_BackOfficeFilter.m_dtBuchungDatumZeitBis;
            dtpBuchungDatumZeit_Bis.Visible = m_BackOfficeFilter.m_bBuchungDatum;

            chkImportDatum.Checked = m_BackOfficeFilter.m_bImportDatum;
            dtpImportDatum_Von.Value = m_BackOfficeFilter.m_dtImportDatumZeitVon;
            dtpImportDatum_Von.Visible = m_BackOfficeFilter.m_bImportDatum;
            dtpImportDatumZeit_Von.Value = m_BackOfficeFilter.m_dtImportDatumZeitVon;
            dtpImportDatumZeit_Von.Visible = m_BackOfficeFilter.m_bImportDatum;
            dtpImportDatum_Bis.Value = m_BackOfficeFilter.m_dtImportDatumZeitBis;
            dtpImportDatum_Bis.Visible = m_BackOfficeFilter.m_bImportDatum;
            dtpImportDatumZeit_Bis.Value = m_BackOfficeFilter.m_dtImportDatumZeitBis;
            dtpImportDatumZeit_Bis.Visible = m_BackOfficeFilter.m_bImportDatum;

            chkStatusUngebucht.Enabled = m_bStatusAuswahl;
            chkStatusGebucht.Enabled = m_bStatusAuswahl;
        }

        /// <summary>
        /// The stored branch list and the three ranges are always overwritten, even when their
        /// checkbox is off, so the filter keeps the last picker values for a later session.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            //Rückgabewert setzen, Fenster schließen und Filter mit neuen Eigenschaften zurück in Klasse
            this.DialogResult = DialogResult.OK;

            m_BackOfficeFilter.m_bStatusUngebucht = chkStatusUngebucht.Checked;
            m_BackOfficeFilter.m_bStatusGebucht = chkStatusGebucht.Checked;

            m_BackOfficeFilter.m_bFilialauswahl = chkFilialauswahl.Checked;
            // Split always yields at least one element, so an empty text box gives a list holding
            // one empty string; no trimming or validation takes place.
            string[] strFilialen = txtFilialauswahl.Text.Split(',');
            m_BackOfficeFilter.m_listFilialen = new List<string>();
            foreach (string strFIH_AdressNr in strFilialen)
            {
                m_BackOfficeFilter.m_listFilialen.Add(strFIH_AdressNr);
            }

            m_BackOfficeFilter.m_bVorgangDatum = chkVorgangDatum.Checked;
            // Takes year, month and day from the date picker and hour, minute and second from the
            // time picker. For example, 05.03 and 14:30:15 give 05.03 14:30:15; milliseconds
            // become zero.
            m_BackOfficeFilter.m_dtVorgangDatumZeitVon = new DateTime(dtpVorgangDatum_Von.Value.Year, dtpVorgangDatum_Von.Value.Month, dtpVorgangDatum_Von.Value.Day, dtpVorgangDatumZeit_Von.Value.Hour, dtpVorgangDatumZeit_Von.Value.Minute, dtpVorgangDatumZeit_Von.Value.Second);
            m_BackOfficeFilter.m_dtVorgangDatumZeitBis = new DateTime(dtpVorgangDatum_Bis.Value.Year, dtpVorgangDatum_Bis.Value.Month, dtpVorgangDatum_Bis.Value.Day, dtpVorgangDatumZeit_Bis.Value.Hour, dtpVorgangDatumZeit_Bis.Value.Minute, dtpVorgangDatumZeit_Bis.Value.Second);

            m_BackOfficeFilter.m_bBuchungDatum = chkBuchungDatum.Checked;
            m_BackOfficeFilter.m_dtBuchungDatumZeitVon = new DateTime(dtpBuchungDatum_Von.Value.Year, dtpBuchungDatum_Von.Value.Month, dtpBuchungDatum_Von.Value.Day, dtpBuchungDatumZeit_Von.Value.Hour, dtpBuchungDatumZeit_Von.Value.Minute, dtpBuchungDatumZeit_Von.Value.Second);
            m_BackOfficeFilter.m_dtBuchungDatumZeitBis = new DateTime(dtpBuchungDatum_Bis.Value.Year, dtpBuchungDatum_Bis.Value.Month, dtpBuchungDatum_Bis.Value.Day, dtpBuchungDatumZeit_Bis.Value.Hour, dtpBuchungDatumZeit_Bis.Value.Minute, dtpBuchungDatumZeit_Bis.Value.Second);

            m_BackOfficeFilter.m_bImportDatum = chkImportDatum.Checked;
            m_BackOfficeFilter.m_dtImportDatumZeitVon = new DateTime(dtpImportDatum_Von.Value.Year, dtpImportDatum_Von.Value.Month, dtpImportDatum_Von.Value.Day, dtpImportDatumZeit_Von.Value.Hour, dtpImportDatumZeit_Von.Value.Minute, dtpImportDatumZeit_Von.Value.Second);
            m_BackOfficeFilter.m_dtImportDatumZeitBis = new DateTime(dtpImportDatum_Bis.Value.Year, dtpImportDatum_Bis.Value.Month, dtpImportDatum_Bis.Value.Day, dtpImportDatumZeit_Bis.Value.Hour, dtpImportDatumZeit_Bis.Value.Minute, dtpImportDatumZeit_Bis.Value.Second);

            this.Close();
        }

        /// <summary>
        /// The filter object is not touched, so edits in the controls are discarded.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            //Rückgabewert setzen und Fenster schließen
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Hides both the pickers and the labels, which Load sets only through this handler.
        /// </summary>
        private void chkVorgangDatum_CheckedChanged(object sender, EventArgs e)
        {
            //Vorgangsdatumzeitpicker (de)aktivieren
            bool bActive = chkVorgangDatum.Checked;
            lblVorgangDatum_Von.Visible = bActive;
            dtpVorgangDatum_Von.Visible = bActive;
            dtpVorgangDatumZeit_Von.Visible = bActive;
            lblVorgangDatum_Bis.Visible = bActive;
            dtpVorgangDatum_Bis.Visible = bActive;
            dtpVorgangDatumZeit_Bis.Visible = bActive;
        }

        private void chkBuchungDatum_CheckedChanged(object sender, EventArgs e)
        {
            //Buchungsdatumzeitpicker (de)aktivieren
            bool bActive = chkBuchungDatum.Checked;
            lblBuchungDatum_Von.Visible = bActive;
            dtpBuchungDatum_Von.Visible = bActive;
            dtpBuchungDatumZeit_Von.Visible = bActive;
            lblBuchungDatum_Bis.Visible = bActive;
            dtpBuchungDatum_Bis.Visible = bActive;
            dtpBuchungDatumZeit_Bis.Visible = bActive;
        }

        private void chkImportDatum_CheckedChanged(object sender, EventArgs e)
        {
            //Importdatumzeitpicker (de)aktivieren
            bool bActive = chkImportDatum.Checked;
            lblImportDatum_Von.Visible = bActive;
            dtpImportDatum_Von.Visible = bActive;
            dtpImportDatumZeit_Von.Visible = bActive;
            lblImportDatum_Bis.Visible = bActive;
            dtpImportDatum_Bis.Visible = bActive;
            dtpImportDatumZeit_Bis.Visible = bActive;
        }

        /// <summary>
        /// The button's visibility depends only on m_bFilialmodus and not on the checkbox state. In
        /// Filialmodus the first change locks the checkbox and text box, so the user cannot undo
        /// it.
        /// </summary>
        private void chkFilialauswahl_CheckedChanged(object sender, EventArgs e)
        {
            //Filialauswahltextbox (de)aktivieren
            //und falls nicht im Filialmodus gestartet, dann Button dafür zur Selektion verfügbar machen
            bool bActive = chkFilialauswahl.Checked;
            txtFilialauswahl.Visible = bActive;
            btnFilialauswahl.Visible = !m_bFilialmodus;
            if (m_bFilialmodus == true)
            {
                chkFilialauswahl.Enabled = false;
                txtFilialauswahl.Enabled = false;
            }
        }

        private void btnFilialauswahl_Click(object sender, EventArgs e)
        {
            //Dient der Selektion der in den Export einzubeziehenden Filialen
            string[] strFilialen = txtFilialauswahl.Text.Split(',');
            // The out parameter replaces the array built from the text box with the selection
            // result; when the call returns false, the text box keeps its previous content.
            bool bResult = AI_Selektiere.SelektiereFiliale(out strFilialen, false);

            if (bResult == true)
            {
                //Anzuzeigenden String aufbauen
                string strFilialen_Anzeige = "";
                // Builds the same comma-joined format that Load displays and btnOK_Click splits
                // again.
                foreach (string strFIH_AdressNr in strFilialen)
                {
                    strFilialen_Anzeige += strFIH_AdressNr + ",";
                }
                strFilialen_Anzeige = strFilialen_Anzeige.TrimEnd(',');

                txtFilialauswahl.Text = strFilialen_Anzeige;
            }
        }
    }
}
