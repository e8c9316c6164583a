/*
 * Shows one branch's §146a notification preview, with any error list added under a FEHLER heading.
 * The caller passes the record to the constructor, and Load builds the title and text from it.
 * Both step buttons end the dialog with Retry, so after a Retry the caller must read
 * DirectionPrevious to know which way to step.
 */
using System;
using System.Windows.Forms;
using MiroRo.ELSTER;

namespace HisGui.ELSTER
{
    /// <summary>
    /// Shows the §146a notification of one branch as it will be exported (the preview text of the
    /// notification and its errors). Previous/next close with Retry and DirectionPrevious, as
    /// frmELSTER_AenderungSteuernummer does for the companies; OK closes.
    /// </summary>
    public class frmELSTER_Mitteilung : HISForm.AI_Form
    {
        private Aufzeichnung146a m_oAufzeichnung146a = null;
        /// <summary>
        /// Stays false unless Previous is clicked, so OK or the close box report no backward step.
        /// </summary>
        private bool m_bDirectionPrevious = false;

        private TextBox txtMitteilung;
        private HISForm.AI_Button btnPrevious;
        private HISForm.AI_Button btnNext;
        private HISForm.AI_Button btnOK;

        public frmELSTER_Mitteilung(ref Aufzeichnung146a oAufzeichnung146a)
        {
            InitializeComponent();

            m_oAufzeichnung146a = oAufzeichnung146a;
        }

        public bool DirectionPrevious { get { return m_bDirectionPrevious; } }

        private void frmELSTER_Mitteilung_Load(object sender, EventArgs e)
        {
            this.Text += " / Firma " + m_oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFirmaNr + " / Filiale " + m_oAufzeichnung146a.Aufzeichnung146a1.HIS_ExportFilialNr;
            // Trimmed, so an error text that is only whitespace counts as no errors and adds no
            // FEHLER block.
            string strFehler = m_oAufzeichnung146a.getHIS_ListeFehlerText().Trim();
            txtMitteilung.Text = m_oAufzeichnung146a.Aufzeichnung146a1.getVorschauTextTXT(m_oAufzeichnung146a.HIS_ExportJN)
                + (strFehler != string.Empty ? "\r\nFEHLER\r\n" + strFehler + "\r\n" : "");
            // Puts the caret at the start with nothing selected.
            txtMitteilung.Select(0, 0);
        }

        private void btnPrevious_Click(object sender, EventArgs e)
        {
            m_bDirectionPrevious = true;
            DialogResult = DialogResult.Retry;
            Close();
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            // Reset explicitly, so a Retry from this button always reads as forward.
            m_bDirectionPrevious = false;
            DialogResult = DialogResult.Retry;
            Close();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        private void InitializeComponent()
        {
            this.txtMitteilung = new TextBox();
            this.btnPrevious = new HISForm.AI_Button();
            this.btnNext = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.SuspendLayout();
            this.txtMitteilung.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.txtMitteilung.Font = new System.Drawing.Font("Courier New", 9F);
            this.txtMitteilung.Location = new System.Drawing.Point(12, 12);
            this.txtMitteilung.Multiline = true;
            this.txtMitteilung.Name = "txtMitteilung";
            this.txtMitteilung.ReadOnly = true;
            this.txtMitteilung.ScrollBars = ScrollBars.Both;
            this.txtMitteilung.Size = new System.Drawing.Size(760, 480);
            this.txtMitteilung.TabIndex = 0;
            this.txtMitteilung.WordWrap = false;
            this.btnPrevious.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnPrevious.Location = new System.Drawing.Point(12, 504);
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Size = new System.Drawing.Size(110, 30);
            this.btnPrevious.TabIndex = 1;
            this.btnPrevious.Text = "< Vorherige";
            this.btnPrevious.Click += new EventHandler(this.btnPrevious_Click);
            this.btnNext.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnNext.Location = new System.Drawing.Point(128, 504);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(110, 30);
            this.btnNext.TabIndex = 2;
            this.btnNext.Text = "Nächste >";
            this.btnNext.Click += new EventHandler(this.btnNext_Click);
            this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnOK.Location = new System.Drawing.Point(662, 504);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(110, 30);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.ClientSize = new System.Drawing.Size(784, 546);
            this.Controls.Add(this.txtMitteilung);
            this.Controls.Add(this.btnPrevious);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.btnOK);
            this.MinimizeBox = false;
            this.Name = "frmELSTER_Mitteilung";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Mitteilung nach § 146a Abs. 4 AO";
            this.Load += new EventHandler(this.frmELSTER_Mitteilung_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
