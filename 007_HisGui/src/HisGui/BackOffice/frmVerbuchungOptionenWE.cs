/*
 * Shows a dialog of posting options for marked goods-receipt lines, backed by an INI file. The
 * constructor binds a settings object to the INI path. Load reads the settings into checkboxes,
 * and OK writes the edited values back if write access was granted. A numeric limit appears as a
 * checkbox that can be cleared but not switched on, because a stored 0 leaves it unchecked and
 * disabled. Callers read the choices through the read-only properties after the dialog closes.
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
    public class frmVerbuchungOptionenWE : AI_Form
    {
        #region private Attribute

        /// <summary>
        /// Bound to the INI path from the constructor, filled by leseINI in Load and written by
        /// schreibeINI in OK.
        /// </summary>
        private AI_BackOfficeSettings m_BackOfficeSettings;
        /// <summary>
        /// When false, OK closes without storing anything, yet the properties still report the
        /// checkbox states.
        /// </summary>
        private bool m_bWrite;

        #endregion

        #region AI_Form Fabrique Clean


        private System.ComponentModel.IContainer components;

        internal AI_CheckBox chkTageUeberschreitungLTBeachten;
        internal AI_Button btnOK;
        internal AI_Button btnAbbruch;
        internal AI_CheckBox chkBuchungsgrenzeBeachten;
        internal AI_CheckBox chkMonatsabschlussBeachten;
        internal AI_Label AI_Label1;
        internal AI_CheckBox chkTageBeachten;

        #endregion

        public frmVerbuchungOptionenWE(string strIniDatei, bool bWrite)
        {
            InitializeComponent();

            // Only the path is bound here; values are read later, in Load.
            m_BackOfficeSettings = new AI_BackOfficeSettings(strIniDatei);
            m_bWrite = bWrite;
        }

        private void frmVerbuchungOptionenWE_Load(object sender, System.EventArgs e)
        {
            m_BackOfficeSettings.leseINI();

            // A limit of 0 gives an unchecked, disabled box; e.g. WE_TageUeberschreitungLT = 5
            // gives a checked, enabled box the user may clear.
            chkTageUeberschreitungLTBeachten.Checked = (m_BackOfficeSettings.WE_TageUeberschreitungLT > 0);
            chkTageUeberschreitungLTBeachten.Enabled = (m_BackOfficeSettings.WE_TageUeberschreitungLT > 0);

            chkMonatsabschlussBeachten.Checked = m_BackOfficeSettings.WE_MonatsabschlussBeachten;
            chkBuchungsgrenzeBeachten.Checked = (m_BackOfficeSettings.WE_FehlerBuchen > 0);
            chkBuchungsgrenzeBeachten.Enabled = (m_BackOfficeSettings.WE_FehlerBuchen > 0);
            chkTageBeachten.Checked = m_BackOfficeSettings.WE_TageBuchen > 0;
            chkTageBeachten.Enabled = (m_BackOfficeSettings.WE_TageBuchen > 0);
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            if (m_bWrite)
            {
                // Unchecking zeroes the limit, while a still-checked box keeps the value read in
                // Load, so 5 is written back as 5.
                if (chkTageUeberschreitungLTBeachten.Checked == false)
                {
                    m_BackOfficeSettings.WE_TageUeberschreitungLT = 0;
                }

                m_BackOfficeSettings.WE_MonatsabschlussBeachten = chkMonatsabschlussBeachten.Checked ;

                if (chkBuchungsgrenzeBeachten.Checked == false)
                {
                    m_BackOfficeSettings.WE_FehlerBuchen = 0;
                }
                if (chkTageBeachten.Checked == false)
                {
                    m_BackOfficeSettings.WE_TageBuchen = 0;
                }

                // Persists the values set above in one call, after every field is updated.
                m_BackOfficeSettings.schreibeINI();
            }

            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnAbbruch_Click(object sender, System.EventArgs e)
        {
            // Cancel stores nothing; the properties still return whatever the user ticked.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Returns the checkbox state rather than the stored value, so it reflects the user's
        /// choice whether or not m_bWrite allowed a write.
        /// </summary>
        public bool TageUeberschreitungLTBeachten
        {
            get { return chkTageUeberschreitungLTBeachten.Checked; }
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
            this.chkTageUeberschreitungLTBeachten = new HISForm.AI_CheckBox();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.chkBuchungsgrenzeBeachten = new HISForm.AI_CheckBox();
            this.chkMonatsabschlussBeachten = new HISForm.AI_CheckBox();
            this.AI_Label1 = new HISForm.AI_Label();
            this.chkTageBeachten = new HISForm.AI_CheckBox();
            this.SuspendLayout();
            // 
            // chkTageUeberschreitungLTBeachten
            // 
            this.chkTageUeberschreitungLTBeachten.AutoSize = true;
            this.chkTageUeberschreitungLTBeachten.Location = new System.Drawing.Point(16, 80);
            this.chkTageUeberschreitungLTBeachten.Name = "chkTageUeberschreitungLTBeachten";
            this.chkTageUeberschreitungLTBeachten.Size = new System.Drawing.Size(253, 17);
            this.chkTageUeberschreitungLTBeachten.TabIndex = 19;
            this.chkTageUeberschreitungLTBeachten.Text = "Überschreitung Liefertermin beachten|117, 3, 60";
            this.chkTageUeberschreitungLTBeachten.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            appearance1.TextHAlignAsString = "Center";
            appearance1.TextVAlignAsString = "Middle";
            this.btnOK.Appearance = appearance1;
            this.btnOK.Location = new System.Drawing.Point(256, 202);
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
            this.btnAbbruch.Location = new System.Drawing.Point(16, 202);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(120, 40);
            this.btnAbbruch.TabIndex = 18;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // chkBuchungsgrenzeBeachten
            // 
            this.chkBuchungsgrenzeBeachten.AutoSize = true;
            this.chkBuchungsgrenzeBeachten.Location = new System.Drawing.Point(16, 136);
            this.chkBuchungsgrenzeBeachten.Name = "chkBuchungsgrenzeBeachten";
            this.chkBuchungsgrenzeBeachten.Size = new System.Drawing.Size(204, 17);
            this.chkBuchungsgrenzeBeachten.TabIndex = 16;
            this.chkBuchungsgrenzeBeachten.Text = "Buchungsgrenze beachten|117, 14, 7";
            this.chkBuchungsgrenzeBeachten.UseVisualStyleBackColor = true;
            // 
            // chkMonatsabschlussBeachten
            // 
            this.chkMonatsabschlussBeachten.AutoSize = true;
            this.chkMonatsabschlussBeachten.Location = new System.Drawing.Point(16, 108);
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
            this.AI_Label1.Size = new System.Drawing.Size(360, 56);
            this.AI_Label1.TabIndex = 12;
            this.AI_Label1.Text = "Wenn Sie markierten Zeilen verbuchen wollen, legen Sie bitte Ihre Einstellungen f" +
                "ür die Verbuchung fest und klicken dann auf OK.|117, 14, 2";
            // 
            // chkTageBeachten
            // 
            this.chkTageBeachten.AutoSize = true;
            this.chkTageBeachten.Location = new System.Drawing.Point(16, 164);
            this.chkTageBeachten.Name = "chkTageBeachten";
            this.chkTageBeachten.Size = new System.Drawing.Size(179, 17);
            this.chkTageBeachten.TabIndex = 20;
            this.chkTageBeachten.Text = "Alter (Tage) beachten|117, 3, 59";
            this.chkTageBeachten.UseVisualStyleBackColor = true;
            // 
            // frmVerbuchungOptionenWE
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(392, 257);
            this.ControlBox = false;
            this.Controls.Add(this.chkTageBeachten);
            this.Controls.Add(this.chkTageUeberschreitungLTBeachten);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.chkBuchungsgrenzeBeachten);
            this.Controls.Add(this.chkMonatsabschlussBeachten);
            this.Controls.Add(this.AI_Label1);
            this.Name = "frmVerbuchungOptionenWE";
            this.Text = "Buchnungseinstellungen|117, 14, 1";
            this.Load += new System.EventHandler(this.frmVerbuchungOptionenWE_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
