/*
 * Shows a dialog of posting options for marked lines, backed by the WV values of an INI-based
 * settings object. The constructor binds that object to the INI path and stores which option boxes
 * are visible. Load reads the settings into the checkboxes, and OK writes them back only when
 * write access was granted. Two options can be forced on and locked by results from
 * AI_Einstellungen, overriding the stored value. Numeric limits act as switches that can be
 * cleared but not turned on when their stored value is 0. Callers read the final choices through
 * the read-only properties.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using MiroRo.BackOffice;
using MiroRo.Misc;

using HISForm;
namespace HisGui.BackOffice
{
    public class frmVerbuchungOptionenWV : AI_Form
    {
        #region private Attribute

        private AI_BackOfficeSettings m_BackOfficeSettings;
        private bool m_bWrite;

        /// <summary>
        /// These fields only show or hide boxes; a hidden box keeps its value, and OK still writes
        /// it.
        /// </summary>
        private bool m_bOptionenUmlagerung;
        private bool m_bOptionenBestaetigungEingangAnforderung;
        private bool m_bOptionenBestaetigungEingangUmlagerung;

        #endregion

        #region AI_Form Fabrique Clean


        private System.ComponentModel.IContainer components;

        internal AI_Button btnOK;
        internal AI_Button btnAbbruch;
        internal AI_CheckBox chkBuchungsgrenzeBeachten;
        internal AI_CheckBox chkMonatsabschlussBeachten;
        internal AI_Label AI_Label1;
        internal AI_CheckBox chkBestaetigungAnnahmeAnforderungOhneBestandBuchen;
        internal AI_CheckBox chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen;
        internal AI_CheckBox chkUmlagerungOhneBestandBuchen;
        internal AI_CheckBox chkTageBeachten;

        #endregion

        public frmVerbuchungOptionenWV(string strIniDatei, bool bWrite, bool bOptionenUmlagerung, bool bOptionenBestaetigungEingang)
        {
            InitializeComponent();

            m_BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
            m_bWrite = bWrite;

            this.m_bOptionenUmlagerung = bOptionenUmlagerung;
            this.m_bOptionenBestaetigungEingangAnforderung = bOptionenBestaetigungEingang;
            // One constructor flag drives both the Anforderung and the Umlagerung confirmation
            // boxes, so they are shown or hidden together.
            this.m_bOptionenBestaetigungEingangUmlagerung = bOptionenBestaetigungEingang;
        }

        private void frmVerbuchungOptionenWV_Load(object sender, System.EventArgs e)
        {
            m_BackOfficeSettings.leseINI();

            // When KassUml returns 2, the INI value is ignored and the box is ticked and locked,
            // so a write on OK stores true.
            if (AI_Einstellungen.KassUml() == 2)
            {
                chkUmlagerungOhneBestandBuchen.Checked = true;
                chkUmlagerungOhneBestandBuchen.Enabled = false;
            }
            else
                chkUmlagerungOhneBestandBuchen.Checked = m_BackOfficeSettings.WV_UmlagerungOhneBestandBuchen;

            // Visibility is set after the value, so a hidden box still carries a Checked state
            // that OK persists.
            chkUmlagerungOhneBestandBuchen.Visible = m_bOptionenUmlagerung;

            chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Checked = m_BackOfficeSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen;
            chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Visible = m_bOptionenBestaetigungEingangAnforderung;

            // Either condition forces this option on; e.g. KassUml() = 1 with BestaetUml() true
            // still ticks and locks the box.
            if (AI_Einstellungen.KassUml() == 2 || AI_Einstellungen.BestaetUml())
            {
                chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked = true;
                chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Enabled = false;
            }
            else
                chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked = m_BackOfficeSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen;

            chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Visible = m_bOptionenBestaetigungEingangUmlagerung;

            chkMonatsabschlussBeachten.Checked = m_BackOfficeSettings.WV_MonatsabschlussBeachten;
            // A stored 0 leaves the box unchecked and disabled, so these limits can be cleared
            // here but not switched on.
            chkBuchungsgrenzeBeachten.Checked = (m_BackOfficeSettings.WV_FehlerBuchen > 0);
            chkBuchungsgrenzeBeachten.Enabled = (m_BackOfficeSettings.WV_FehlerBuchen > 0);
            chkTageBeachten.Checked = m_BackOfficeSettings.WV_TageBuchen > 0;
            chkTageBeachten.Enabled = (m_BackOfficeSettings.WV_TageBuchen > 0);
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // Without write access nothing is stored, but DialogResult is still OK and the
            // properties return the on-screen choices.
            if (m_bWrite)
            {
                // The three booleans are written whatever their visibility or lock state.
                m_BackOfficeSettings.WV_UmlagerungOhneBestandBuchen = chkUmlagerungOhneBestandBuchen.Checked;
                m_BackOfficeSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen = chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Checked;
                m_BackOfficeSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen = chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked;

                m_BackOfficeSettings.WV_MonatsabschlussBeachten = chkMonatsabschlussBeachten.Checked ;

                // Clearing a box zeroes its limit, while a ticked box leaves the value read in
                // Load unchanged.
                if (chkBuchungsgrenzeBeachten.Checked == false)
                {
                    m_BackOfficeSettings.WV_FehlerBuchen = 0;
                }
                if (chkTageBeachten.Checked == false)
                {
                    m_BackOfficeSettings.WV_TageBuchen = 0;
                }
                // Stores the updated values in one call after all fields are set.
                m_BackOfficeSettings.schreibeINI();
            }

            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnAbbruch_Click(object sender, System.EventArgs e)
        {
            // Cancel writes nothing.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// These getters read the checkboxes directly, so a forced, locked box reports true even
        /// when the INI says otherwise.
        /// </summary>
        public bool UmlagerungOhneBestandBuchen
        {
            get { return chkUmlagerungOhneBestandBuchen.Checked; }
        }

        public bool BestaetigungAnnahmeAnforderungOhneBestandBuchen
        {
            get { return chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Checked; }
        }

        public bool BestaetigungAnnahmeUmlagerungOhneBestandBuchen
        {
            get { return chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Checked; }
        }

        public bool MonatsabschlussBeachten
        {
            get { return chkMonatsabschlussBeachten.Checked; }
        }

        public bool BuchungsgrenzeBeachten
        {
            get { return chkBuchungsgrenzeBeachten.Checked; }
        }

        public bool TageBeachten
        {
            get { return chkTageBeachten.Checked; }
        }
        #region Vom AI_Form Fabrique einzufügen Control Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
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

        #endregion

        private void InitializeComponent()
        {
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.chkBuchungsgrenzeBeachten = new HISForm.AI_CheckBox();
            this.chkMonatsabschlussBeachten = new HISForm.AI_CheckBox();
            this.AI_Label1 = new HISForm.AI_Label();
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.chkUmlagerungOhneBestandBuchen = new HISForm.AI_CheckBox();
            this.chkTageBeachten = new HISForm.AI_CheckBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            appearance1.TextHAlignAsString = "Center";
            appearance1.TextVAlignAsString = "Middle";
            this.btnOK.Appearance = appearance1;
            this.btnOK.Location = new System.Drawing.Point(368, 258);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(120, 40);
            this.btnOK.TabIndex = 17;
            this.btnOK.Text = "OK|32,1,10035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            appearance2.TextHAlignAsString = "Center";
            appearance2.TextVAlignAsString = "Middle";
            this.btnAbbruch.Appearance = appearance2;
            this.btnAbbruch.Location = new System.Drawing.Point(16, 258);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(120, 40);
            this.btnAbbruch.TabIndex = 18;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // chkBuchungsgrenzeBeachten
            // 
            this.chkBuchungsgrenzeBeachten.AutoSize = true;
            this.chkBuchungsgrenzeBeachten.Location = new System.Drawing.Point(16, 192);
            this.chkBuchungsgrenzeBeachten.Name = "chkBuchungsgrenzeBeachten";
            this.chkBuchungsgrenzeBeachten.Size = new System.Drawing.Size(204, 17);
            this.chkBuchungsgrenzeBeachten.TabIndex = 16;
            this.chkBuchungsgrenzeBeachten.Text = "Buchungsgrenze beachten|117, 14, 7";
            this.chkBuchungsgrenzeBeachten.UseVisualStyleBackColor = true;
            // 
            // chkMonatsabschlussBeachten
            // 
            this.chkMonatsabschlussBeachten.AutoSize = true;
            this.chkMonatsabschlussBeachten.Location = new System.Drawing.Point(16, 164);
            this.chkMonatsabschlussBeachten.Name = "chkMonatsabschlussBeachten";
            this.chkMonatsabschlussBeachten.Size = new System.Drawing.Size(206, 17);
            this.chkMonatsabschlussBeachten.TabIndex = 13;
            this.chkMonatsabschlussBeachten.Text = "Monatsabschluss beachten|117, 14, 6";
            this.chkMonatsabschlussBeachten.UseVisualStyleBackColor = true;
            // 
            // AI_Label1
            // 
            this.AI_Label1.Location = new System.Drawing.Point(16, 16);
            this.AI_Label1.Name = "AI_Label1";
            this.AI_Label1.Size = new System.Drawing.Size(472, 56);
            this.AI_Label1.TabIndex = 12;
            this.AI_Label1.Text = "Wenn Sie markierten Zeilen verbuchen wollen, legen Sie bitte Ihre Einstellungen f" +
                "ür die Verbuchung fest und klicken dann auf OK.|117, 14, 2";
            // 
            // chkBestaetigungAnnahmeAnforderungOhneBestandBuchen
            // 
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.AutoSize = true;
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Location = new System.Drawing.Point(16, 136);
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Name = "chkBestaetigungAnnahmeAnforderungOhneBestandBuchen";
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Size = new System.Drawing.Size(499, 17);
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.TabIndex = 110;
            this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen.Text = "Bestätigung Warenannahme zu Anforderung trotz fehlendem Bestand komplett verbuche" +
                "n|117, 3, 51";
            // 
            // chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen
            // 
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.AutoSize = true;
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Location = new System.Drawing.Point(16, 108);
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Name = "chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen";
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Size = new System.Drawing.Size(500, 17);
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.TabIndex = 108;
            this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen.Text = "Bestätigung Warenannahme zu Umlagerung trotz fehlendem Bestand komplett verbuchen" +
                "|117, 3, 52";
            // 
            // chkUmlagerungOhneBestandBuchen
            // 
            this.chkUmlagerungOhneBestandBuchen.AutoSize = true;
            this.chkUmlagerungOhneBestandBuchen.Location = new System.Drawing.Point(16, 80);
            this.chkUmlagerungOhneBestandBuchen.Name = "chkUmlagerungOhneBestandBuchen";
            this.chkUmlagerungOhneBestandBuchen.Size = new System.Drawing.Size(359, 17);
            this.chkUmlagerungOhneBestandBuchen.TabIndex = 109;
            this.chkUmlagerungOhneBestandBuchen.Text = "Umlagerungen trotz fehlendem Bestand komplett verbuchen|117, 3, 18";
            // 
            // chkTageBeachten
            // 
            this.chkTageBeachten.AutoSize = true;
            this.chkTageBeachten.Location = new System.Drawing.Point(16, 220);
            this.chkTageBeachten.Name = "chkTageBeachten";
            this.chkTageBeachten.Size = new System.Drawing.Size(179, 17);
            this.chkTageBeachten.TabIndex = 16;
            this.chkTageBeachten.Text = "Alter (Tage) beachten|117, 3, 59";
            this.chkTageBeachten.UseVisualStyleBackColor = true;
            // 
            // frmVerbuchungOptionenWV
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(504, 313);
            this.ControlBox = false;
            this.Controls.Add(this.chkBestaetigungAnnahmeAnforderungOhneBestandBuchen);
            this.Controls.Add(this.chkBestaetigungAnnahmeUmlagerungOhneBestandBuchen);
            this.Controls.Add(this.chkUmlagerungOhneBestandBuchen);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.chkTageBeachten);
            this.Controls.Add(this.chkBuchungsgrenzeBeachten);
            this.Controls.Add(this.chkMonatsabschlussBeachten);
            this.Controls.Add(this.AI_Label1);
            this.Name = "frmVerbuchungOptionenWV";
            this.Text = "Buchnungseinstellungen|117, 14, 1";
            this.Load += new System.EventHandler(this.frmVerbuchungOptionenWV_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
