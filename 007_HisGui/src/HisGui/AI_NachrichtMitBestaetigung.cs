/*
 * Shows a message that the user must confirm by typing a random four-digit code. The constructor
 * stores the texts and draws the code, Load fills the labels and limits the input length, and the
 * OK handler closes with OK only when the typed text matches exactly. A wrong entry shows an error
 * box and leaves the dialog open.
 */
using System;
using System.Windows.Forms;
using TaldeVik;

namespace HisGui
{
    public partial class AI_NachrichtMitBestaetigung : HISForm.AI_Form
    {
        private string m_strTitelText;
        private string m_strNachrichtText;
        private string m_strHinweisBestaetigungText;
        private bool m_bMitAbbrechen;
        private string m_strEingabeOK;

        public AI_NachrichtMitBestaetigung(string strNachrichtText,
                                           string strTitelText,
                                           string strHinweisBestaetigungText = "",
                                           bool bMitAbbrechen = true)
        {
            this.InitializeComponent();
            this.m_strNachrichtText = strNachrichtText;
            this.m_strTitelText = strTitelText;
            this.m_strHinweisBestaetigungText = strHinweisBestaetigungText;
            this.m_bMitAbbrechen = bMitAbbrechen;

            // Next(100, 9999) yields 100 to 9998, and D04 pads to four digits, so 123 becomes
            // "0123" and the code is always four characters.
            this.m_strEingabeOK = string.Format("{0:D04}", new Random().Next(100, 9999));
        }

        private void NachrichtMitBestaetigung_Load(object sender, EventArgs e)
        {
            Text = m_strTitelText;
            m_lblNachricht.Text = m_strNachrichtText;
            // An empty hint selects text variant 1 or 2 by whether cancelling is offered, and
            // either way the code is filled in.
            if (m_strHinweisBestaetigungText != string.Empty)
            {
                m_lblHinweisBestaetigung.Text = string.Format(m_strHinweisBestaetigungText, m_strEingabeOK);
            }
            else if (m_bMitAbbrechen)
            {
                m_lblHinweisBestaetigung.Text = DBCode.DBGetText(25, 49, 1, m_strEingabeOK);
            }
            else
            {
                m_lblHinweisBestaetigung.Text = DBCode.DBGetText(25, 49, 2, m_strEingabeOK);
            }
            // Sized to the four-character code, so the box cannot take extra characters.
            m_txtBestaetigung.MaxLength = m_strEingabeOK.Length;

            m_btnAbbruch.Visible = m_bMitAbbrechen;
        }

        private void AI_NachrichtMitBestaetigung_Activated(object sender, EventArgs e)
        {
            this.m_txtBestaetigung.Focus();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // This is an exact string comparison with no trimming, so leading zeros must be typed.
            if (m_txtBestaetigung.Text == m_strEingabeOK)
            {
                DialogResult = DialogResult.OK;
                Close();
            }
            else
            {
                MessageBox.Show(DBCode.DBGetText(25, 49, 4), DBCode.DBGetText(25, 49, 3));
            }
        }

        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
