/*
 * Lets the user type or pick a search phrase: on Load it fills the combo box with preset log
 * phrases, and the two buttons set DialogResult and close the form, after which the caller can
 * check the result and read SuchText.
 */
using System;






using System.Windows.Forms;



using HISForm;



namespace HisGui.BackOffice

{
    public partial class frmProtokollSucheText : AI_Form

    {

        public frmProtokollSucheText()

        {

            InitializeComponent();

        }



        /// <summary>
        /// Returns the combo box's Text, so it holds either a typed phrase or a chosen preset; it
        /// can be empty, because OK does not check it.
        /// </summary>
        public string SuchText

        {

            get { return cbSuchText.Text; }

        }



        /// <summary>
        /// The presets are only suggestions, since the combo box keeps its default editable style
        /// and any text may be entered.
        /// </summary>
        private void frmProtokollSucheText_Load(object sender, EventArgs e)

        {

            cbSuchText.Items.Add("Buche Verkäufe ab Belegnr");

            cbSuchText.Items.Add("Verkäufe verbucht bis Belegnr");

            cbSuchText.Items.Add("hole Datei >Von");

            cbSuchText.Items.Add("Datenabruf erfolgreich");

            cbSuchText.Items.Add("Daten verbuchen für Kasse");

            cbSuchText.Items.Add("FTP-Abruf automatisch gestartet");

            cbSuchText.Items.Add("FTP-Abruf manuell gestartet");

            cbSuchText.Items.Add("Daten in Sammel-Dateien umspeichern - START");

            cbSuchText.Items.Add("Lastschriften speichern - START");

            cbSuchText.Items.Add("Windows-Wareneingänge verbuchen - START");

            cbSuchText.Items.Add("Kunden speichern - START");

            cbSuchText.Items.Add("Warenverschiebungen verbuchen - START");

            cbSuchText.Items.Add("WV-Bestätigungen verbuchen - START");

            cbSuchText.Items.Add("Auswahlen speichern - START");

            cbSuchText.Items.Add("Etiketten erzeugen - START");

            cbSuchText.Items.Add("Verkäufe/Rücknahmen verbuchen - START");

            cbSuchText.Items.Add("Temporäre Daten bereinigen - START");

            cbSuchText.Items.Add("Stempeldaten umspeichern - START");

            cbSuchText.Items.Add("Abschlussdaten umspeichern - START");

        }



        private void btnAbbruch_Click(object sender, EventArgs e)

        {

            this.DialogResult = DialogResult.Cancel;

            this.Close();

        }



        /// <summary>
        /// OK marks SuchText as the value to use, while the cancel button returns Cancel so it can
        /// be ignored.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)

        {

            this.DialogResult = DialogResult.OK;

            this.Close();

        }

    }

}
