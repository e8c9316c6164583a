/*
 * Lets the user edit the ELSTER export settings in a dialog. On load it reads the settings from
 * the ini file that Misc.getIniDatei names into an AI_ELSTER_Settings object and fills the
 * controls from it. On OK it checks the input, copies the controls back into that same object and
 * writes it with schreibeIni. The users chosen for the StartCenter hint appear in a list box as
 * "number name" lines, built from a sorted list of users read from the BENUTZER table. Saving gets
 * the numbers back from the first m_iLenBenutzerNr characters of each line, so the number width
 * found on load and the list box text must match. The two CheckedChanged handlers keep the
 * user-list controls and the e-mail controls visible or enabled to match the current choice.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace HisGui.ELSTER
{
    public partial class frmELSTER_Einstellungen : HISForm.AI_Form
    {
        /// <summary>
        /// Created in the Load handler and written back only by btnOK_Click. It is null until Load
        /// has run, so the OK path depends on Load having run first.
        /// </summary>
        private MiroRo.ELSTER.AI_ELSTER_Settings m_oELSTER_Settings;
        /// <summary>
        /// Holds the users from the BENUTZER table, keyed by their zero-padded number (e.g. "0007")
        /// with the trimmed name as value. The sorted key order is the row order shown in the
        /// selection dialog.
        /// </summary>
        private SortedList<string, string> m_slistBenutzer = new SortedList<string, string>();
        /// <summary>
        /// Width of the user number. It is also the count of leading characters that
        /// getAuswahlListeBox cuts from each list box line. It stays 4 if the table is not valid.
        /// </summary>
        private int m_iLenBenutzerNr = 4;
        /// <summary>
        /// Composite format that matches m_iLenBenutzerNr; the two must always change together.
        /// </summary>
        private string m_strFormatBenutzerNr = "{0:D04}";

        public frmELSTER_Einstellungen()
        {
            InitializeComponent();
        }

        private void frmELSTER_Einstellungen_Load(object sender, EventArgs e)
        {
            m_oELSTER_Settings = new MiroRo.ELSTER.AI_ELSTER_Settings(MiroRo.ELSTER.Misc.getIniDatei());

            using (TaldeVik.DBDatei oBNUTZER = new TaldeVik.DBDatei("BENUTZER"))
            {
                if (oBNUTZER.isValid())
                {
                    // The width is the length of the string GetStr returns for BENUTZNR, read
                    // before the record pointer is moved with top().
                    m_iLenBenutzerNr = oBNUTZER.GetStr("BENUTZNR").Length;
                    // The escaped braces build a composite format: a width of 4 gives "{0:D04}",
                    // so user 7 becomes "0007".
                    m_strFormatBenutzerNr = string.Format("{{0:D0{0}}}", m_iLenBenutzerNr);
                    oBNUTZER.top();
                    while (!oBNUTZER.eof())
                    {
                        // Deleted records, numbers of 0 or less and empty names are left out, so
                        // such users can be neither picked nor restored.
                        if (!oBNUTZER.deleted())
                        {
                            if (oBNUTZER.GetInt("BENUTZNR") > 0 && oBNUTZER.GetTrim("NAME") != string.Empty)
                            {
                                // SortedList.Add throws on a key that is already present, so each
                                // user number may occur only once among the kept rows.
                                m_slistBenutzer.Add(string.Format(m_strFormatBenutzerNr, oBNUTZER.GetInt("BENUTZNR")), oBNUTZER.GetTrim("NAME"));
                            }
                        }
                        oBNUTZER.skip();
                    }
                    oBNUTZER.close();
                }
            }

            // Goes through setNumericUpDownValue so that a stored value outside the designer range
            // of 1 to 365 widens the range instead of throwing.
            setNumericUpDownValue(ref nudKomplettExport_AusserbetriebnahmeAS_MaxTage, m_oELSTER_Settings.KomplettExport_AusserbetriebnahmeAS_MaxTage);
            bool bBenutzerListeEnthalten = false;
            // Only modes 3 and 4 carry a user list. Any value outside 0 to 4 falls back to mode 1,
            // the same fallback btnOK_Click uses. Checking a radio here fires
            // radHinweisStartCenter_CheckedChanged, which sets the visibility of the list
            // controls.
            switch (m_oELSTER_Settings.StartCenterHinweis_Modus)
            {
                case 0:
                    {
                        radStartCenterHinweis_Modus0.Checked = true;
                        break;
                    }
                case 1:
                    {
                        radStartCenterHinweis_Modus1.Checked = true;
                        break;
                    }
                case 2:
                    {
                        radStartCenterHinweis_Modus2.Checked = true;
                        break;
                    }
                case 3:
                    {
                        radStartCenterHinweis_Modus3.Checked = true;
                        bBenutzerListeEnthalten = true;
                        break;
                    }
                case 4:
                    {
                        radStartCenterHinweis_Modus4.Checked = true;
                        bBenutzerListeEnthalten = true;
                        break;
                    }
                default:
                    {
                        radStartCenterHinweis_Modus1.Checked = true;
                        break;
                    }
            }

            // Each stored number is formatted to a key, and only keys still present in
            // m_slistBenutzer are kept; the array is then shrunk to the kept count. Example:
            // stored 7 and 12, with user 12 gone, yields { "0007" }, shown as "0007" plus the
            // name.
            if (bBenutzerListeEnthalten)
            {
                int iNrBenutzer = 0;
                string[] vstrAuswahl = new string[m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer.Count];
                for (int i = 0; i < m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer.Count; i++)
                {
                    if (m_slistBenutzer.ContainsKey(string.Format(m_strFormatBenutzerNr, m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer[i])))
                    {
                        vstrAuswahl[iNrBenutzer] = string.Format(m_strFormatBenutzerNr, m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer[i]);
                        iNrBenutzer++;
                    }
                }
                if (iNrBenutzer < m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer.Count)
                {
                    System.Array.Resize(ref vstrAuswahl, iNrBenutzer);
                }
                // Called without the dialog, so it only rebuilds the list box from vstrAuswahl.
                this.AuswahlListe("", ref vstrAuswahl, ref m_slistBenutzer, ref lbStartCenterHinweis_ListeBenutzer, false);
            }

            // Setting true fires chkEMailHinweis_SendenJN_CheckedChanged, which enables the e-mail
            // fields. Setting false changes nothing, so the fields stay disabled as the designer
            // left them.
            chkEMailHinweis_SendenJN.Checked = m_oELSTER_Settings.EMailHinweis_SendenJN;
            setNumericUpDownValue(ref nudEMailHinweis_SendenStatusTage, m_oELSTER_Settings.EMailHinweis_SendenStatusTage);
            txtEMailHinweis_Empfaenger.Text = m_oELSTER_Settings.EMailHinweis_Empfaenger;
            txtEMailHinweis_Kopie.Text = m_oELSTER_Settings.EMailHinweis_Kopie;
            txtEMailHinweis_Absender.Text = m_oELSTER_Settings.EMailHinweis_Absender;
            txtEMailHinweis_SMTPServer.Text = m_oELSTER_Settings.EMailHinweis_SMTPServer;
            txtEMailHinweis_Anmeldename.Text = m_oELSTER_Settings.EMailHinweis_Anmeldename;
            txtEMailHinweis_Passwort.Text = m_oELSTER_Settings.EMailHinweis_Passwort;
            // The designer range for the port is 0 to 10000. A stored port such as 25000 first
            // raises Maximum to 25000.
            setNumericUpDownValue(ref nudEMailHinweis_SMTPPort, m_oELSTER_Settings.EMailHinweis_SMTPPort);
            chkEMailHinweis_SMTPSSL.Checked = m_oELSTER_Settings.EMailHinweis_SMTPSSL;

            if (HisUsr.USR_HisMandant.Exemplar().GetId() == int.MaxValue)
            {
                nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Value = m_oELSTER_Settings.KomplettExport_AusserbetriebnahmeAS_MaxTage;
            }
        }

        /// <summary>
        /// Widens Minimum or Maximum when iValue lies outside them, because assigning Value outside
        /// the range throws ArgumentOutOfRangeException. The widened range stays for the rest of
        /// the dialog's life.
        /// </summary>
        private void setNumericUpDownValue(ref NumericUpDown nudNumericUpDown, int iValue)
        {
            if (iValue < nudNumericUpDown.Minimum)
            {
                nudNumericUpDown.Minimum = iValue;
            }
            if (iValue > nudNumericUpDown.Maximum)
            {
                nudNumericUpDown.Maximum = iValue;
            }
            nudNumericUpDown.Value = iValue;
        }

        /// <summary>
        /// Converts the decimal Value to int so it can be stored in the settings object.
        /// </summary>
        private int getNumericUpDownValueInt32(ref NumericUpDown nudNumericUpDown)
        {
            return Convert.ToInt32(nudNumericUpDown.Value);
        }

        /// <summary>
        /// Closes without touching m_oELSTER_Settings or the ini file.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Every check below returns before any setting is assigned, so an aborted OK leaves
        /// m_oELSTER_Settings unchanged and the dialog open. The steps run in this order: warn if
        /// no notification is on, require users for modes 3 and 4, require the mail fields, offer a
        /// test mail, then copy the controls, write the ini and close with OK.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // Mode 0 together with e-mail off means no notification at all; answering No keeps the
            // dialog open.
            if (radStartCenterHinweis_Modus0.Checked && !chkEMailHinweis_SendenJN.Checked)
            {
                if (MessageBox.Show("Es ist keine Benachrichtigungsmethode aktiviert!\r\n"
                                    + "\r\n"
                                    + "Sind Sie sicher, dass Sie die Einstellugen wie gewählt speichern möchten?\r\n"
                                    + "Sie erhalten dann keinen Hinweis auf eine eventuell nötige ELSTER-Meldung!", "ACHTUNG",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                {
                    return;
                }
            }

            // Modes 3 and 4 need chosen users, so an empty list opens the selection dialog and
            // nothing is saved until OK is pressed again.
            if (radStartCenterHinweis_Modus3.Checked || radStartCenterHinweis_Modus4.Checked)
            {
                if (lbStartCenterHinweis_ListeBenutzer.Items.Count == 0)
                {
                    MessageBox.Show("Es wurde keine Benutzer für den Hinweis im StartCenter ausgewählt!\r\n"
                                    + "\r\n"
                                    + "Bitte wählen Sie im nächsten Fenster die Benutzer aus, bei denen der Hinweis im StartCenter"
                                    + (radStartCenterHinweis_Modus4.Checked ? " NICHT " : " ") + "angezeigt werden soll.\r\n"
                                    + "Schließen Sie danach das Fenster zum Speichern über die Schaltfläche \"" + btnOK.Text + "\"\r\n", "ACHTUNG",
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    btnStartCenterHinweis_ListeBenutzer_Click(btnStartCenterHinweis_ListeBenutzer, new System.EventArgs());
                    return;
                }
            }

            // Only recipient, sender and SMTP server are required; copy, login name and password
            // may be left empty.
            if (chkEMailHinweis_SendenJN.Checked)
            {
                if (txtEMailHinweis_Empfaenger.Text.Trim() == string.Empty
                    || txtEMailHinweis_Absender.Text.Trim() == string.Empty
                    || txtEMailHinweis_SMTPServer.Text.Trim() == string.Empty)
                {
                    MessageBox.Show("Die Benachrichtigung per E-Mail ist aktiviert, aber die Einstellungen für den E-Mail-Versand sind unvollständig!\n\r\n"
                                    + "Bitte ergänzen Sie die Einstellungen.\r\n", "ACHTUNG",
                                    MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
            }

            if (chkEMailHinweis_SendenJN.Checked)
            {
                if (MessageBox.Show("Die Benachrichtigung per E-Mail ist aktiviert.\r\n"
                                    + "\r\n"
                                    + "Soll vor dem Speichern der Einstellungen eine Test-E-Mail geschickt werden, um sicherzustellen, dass die Einstellungen korrekt sind?\r\n", "FRAGE",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    // A failed test mail stops the save; sendeTestHinweisEMail has already shown
                    // the error.
                    if (!sendeTestHinweisEMail())
                    {
                        return;
                    }
                }
            }

            m_oELSTER_Settings.KomplettExport_AusserbetriebnahmeAS_MaxTage = getNumericUpDownValueInt32(ref nudKomplettExport_AusserbetriebnahmeAS_MaxTage);

            bool btmpStartCenterListenBenutzer = false;
            // Uses the same mapping as Load: the checked radio gives the mode, and 1 is used when
            // none is checked.
            if (radStartCenterHinweis_Modus0.Checked)
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 0;
            }
            else if (radStartCenterHinweis_Modus1.Checked)
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 1;
            }
            else if (radStartCenterHinweis_Modus2.Checked)
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 2;
            }
            else if (radStartCenterHinweis_Modus3.Checked)
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 3;
                btmpStartCenterListenBenutzer = true;
            }
            else if (radStartCenterHinweis_Modus4.Checked)
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 4;
                btmpStartCenterListenBenutzer = true;
            }
            else
            {
                m_oELSTER_Settings.StartCenterHinweis_Modus = 1;
            }
            // The list is cleared for every mode, so only modes 3 and 4 save users. Switching to
            // any other mode discards the stored selection.
            m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer.Clear();
            if (btmpStartCenterListenBenutzer)
            {
                int iNumtmpBenutzer;
                // Each list box line starts with the padded number, so "0007 Name" is cut to
                // "0007" and parsed to 7. Entries that do not parse as int are dropped.
                foreach (string strBenutzerKey in getAuswahlListeBox(ref lbStartCenterHinweis_ListeBenutzer, m_iLenBenutzerNr))
                {
                    if (int.TryParse(strBenutzerKey.Trim(), out iNumtmpBenutzer))
                    {
                        m_oELSTER_Settings.StartCenterHinweis_ListeBenutzer.Add(iNumtmpBenutzer);
                    }
                }
            }

            m_oELSTER_Settings.EMailHinweis_SendenJN = chkEMailHinweis_SendenJN.Checked;
            m_oELSTER_Settings.EMailHinweis_SendenStatusTage = getNumericUpDownValueInt32(ref nudEMailHinweis_SendenStatusTage);
            // Text fields are saved trimmed, the same way the checks and the test mail read them.
            m_oELSTER_Settings.EMailHinweis_Empfaenger = txtEMailHinweis_Empfaenger.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_Kopie = txtEMailHinweis_Kopie.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_Absender = txtEMailHinweis_Absender.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_SMTPServer = txtEMailHinweis_SMTPServer.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_Anmeldename = txtEMailHinweis_Anmeldename.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_Passwort = txtEMailHinweis_Passwort.Text.Trim();
            m_oELSTER_Settings.EMailHinweis_SMTPPort = getNumericUpDownValueInt32(ref nudEMailHinweis_SMTPPort);
            m_oELSTER_Settings.EMailHinweis_SMTPSSL = chkEMailHinweis_SMTPSSL.Checked;

            // The ini is written only after every check has passed.
            m_oELSTER_Settings.schreibeIni();

            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnTestHinweisEMail_Click(object sender, EventArgs e)
        {
            // The result is ignored here; only btnOK_Click acts on it.
            sendeTestHinweisEMail();
        }

        /// <summary>
        /// Sends a test mail using the current, unsaved control values and shows the outcome.
        /// Returns true only when HISMail.SendEmail reports success.
        /// </summary>
        private bool sendeTestHinweisEMail()
        {
            // The recipient and copy fields are split on commas with empty pieces dropped, so
            // "a@x,,b@y" gives two addresses. Only the whole field is trimmed beforehand.
            List<string> lstTo = new List<string>(txtEMailHinweis_Empfaenger.Text.Trim().Split(new char[]{',' }, StringSplitOptions.RemoveEmptyEntries));
            List<string> lstCc = new List<string>(txtEMailHinweis_Kopie.Text.Trim().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            string strBetreff = "Test-E-Mail Hinweis ELSTER-Meldung";
            string strText = "Test-E-Mail für Optionen Hinweis ELSTER-Meldung";

            if (MiroRo.HISMail.SendEmail(
                lstTo,
                txtEMailHinweis_Absender.Text.Trim(),
                strBetreff,
                strText,
                txtEMailHinweis_Anmeldename.Text.Trim(),
                txtEMailHinweis_Passwort.Text.Trim(),
                txtEMailHinweis_SMTPServer.Text.Trim(),
                getNumericUpDownValueInt32(ref nudEMailHinweis_SMTPPort),
                null,
                chkEMailHinweis_SMTPSSL.Checked,
                lstCc,
                null,
                false
                ))
            {
                MessageBox.Show("Test-E-Mail erfolgreichreich versandt.");
                return true;
            }
            else
            {
                // The message adds HISMail.ERROR when it is non-empty and the text of
                // HISMail.lastex when that is set.
                MessageBox.Show("Fehler: Test-E-Mail konnte NICHT versandt werden.\r\n"
                    + "\r\n"
                    + (MiroRo.HISMail.ERROR != null && MiroRo.HISMail.ERROR != string.Empty ? MiroRo.HISMail.ERROR + "\r\n"
                                                                                             + "\r\n" : "")
                    + (MiroRo.HISMail.lastex != null ? MiroRo.HISMail.lastex.ToString() : ""));
                return false;
            }
        }

        /// <summary>
        /// Shared by all five mode radios. The user label, list box and selection button are
        /// visible only for modes 3 and 4. Hiding them keeps the list contents, which btnOK_Click
        /// then does not save.
        /// </summary>
        private void radHinweisStartCenter_CheckedChanged(object sender, EventArgs e)
        {
            bool blnTmpBenutzerListeAktiv = radStartCenterHinweis_Modus3.Checked || radStartCenterHinweis_Modus4.Checked;
            lblStartCenterHinweis_ListeBenutzer.Visible = blnTmpBenutzerListeAktiv;
            lbStartCenterHinweis_ListeBenutzer.Visible = blnTmpBenutzerListeAktiv;
            btnStartCenterHinweis_ListeBenutzer.Visible = blnTmpBenutzerListeAktiv;
        }

        /// <summary>
        /// Fills lbListBox with "key name" lines for those keys in vstrAuswahl that exist in
        /// slistAuswahlliste, in vstrAuswahl order. With bShowDialog it first shows the selection
        /// dialog over all entries and takes its result into vstrAuswahl; the return value is then
        /// the dialog's success. Without the dialog it returns true. With an empty source list
        /// nothing happens and it returns false.
        /// </summary>
        public bool AuswahlListe(string strText, ref string[] vstrAuswahl, ref SortedList<string, string> slistAuswahlliste, ref ListBox lbListBox, bool bShowDialog)
        {
            bool retValue = false;

            if (slistAuswahlliste.Count > 0)
            {
                if (bShowDialog)
                {
                    // One row for each entry, with three columns: a running index, the key and the
                    // name.
                    string[,] strAuswahlAnzeige = new string[slistAuswahlliste.Count - 1 + 1, 3];
                    string[] strAuswahlAnzeigeHeader = { "Nummer", "Name" };

                    int iauswahlAnzeige = -1;
                    foreach (KeyValuePair<string, string> kvp in slistAuswahlliste)
                    {
                        iauswahlAnzeige += 1;
                        strAuswahlAnzeige[iauswahlAnzeige, 0] = iauswahlAnzeige.ToString();    // 0 dummy
                        strAuswahlAnzeige[iauswahlAnzeige, 1] = kvp.Key;
                        strAuswahlAnzeige[iauswahlAnzeige, 2] = kvp.Value;
                    }

                    if (AI_Selektiere.SelektiereObj(out vstrAuswahl
                                                    , strAuswahlAnzeige
                                                    , "Auswahl Benutzer"
                                                    , strAuswahlAnzeigeHeader
                                                    , true
                                                    , 1
                                                    , 1
                                                    , null) == true)
                    {
                        retValue = true;
                    }
                }
                else
                {
                    retValue = true;
                }

                // The box is cleared and rebuilt from whatever vstrAuswahl holds after the call;
                // keys missing from the source list are skipped.
                lbListBox.Items.Clear();
                foreach (string strAuswahl in vstrAuswahl)
                {
                    if (slistAuswahlliste.ContainsKey(strAuswahl))
                    {
                        lbListBox.Items.Add(string.Format("{0} {1}", strAuswahl, slistAuswahlliste[strAuswahl]));
                    }
                }
            }

            return retValue;
        }

        /// <summary>
        /// Returns the first iLenAuswahl characters of each line in an array sized to the item
        /// count. Lines no longer than iLenAuswahl are skipped, which leaves their slots at the end
        /// null.
        /// </summary>
        private string[] getAuswahlListeBox(ref ListBox lbListBox, int iLenAuswahl)
        {
            string[] vstrReturn = new string[lbListBox.Items.Count];

            int iCounter = -1;            
            foreach (string strListBoxItem in lbListBox.Items)
            {
                if (strListBoxItem.Length > iLenAuswahl)
                {
                    iCounter = iCounter + 1;
                    vstrReturn[iCounter] = strListBoxItem.Substring(0, iLenAuswahl);
                }
            }

            return vstrReturn;
        }

        /// <summary>
        /// Opens the selection dialog over all users and replaces the list box lines with the
        /// chosen users. btnOK_Click also calls it when mode 3 or 4 has no users.
        /// </summary>
        private void btnStartCenterHinweis_ListeBenutzer_Click(object sender, EventArgs e)
        {
            string[] vstrAuswahl = getAuswahlListeBox(ref lbStartCenterHinweis_ListeBenutzer, m_iLenBenutzerNr);
            this.AuswahlListe("Auswahl Benutzer", ref vstrAuswahl, ref m_slistBenutzer, ref lbStartCenterHinweis_ListeBenutzer, true);
        }

        /// <summary>
        /// Enables or disables every e-mail field and the test button together with the checkbox;
        /// all of them start disabled in the designer.
        /// </summary>
        private void chkEMailHinweis_SendenJN_CheckedChanged(object sender, EventArgs e)
        {
            bool blnTmpAktivierung = chkEMailHinweis_SendenJN.Checked;
            nudEMailHinweis_SendenStatusTage.Enabled = blnTmpAktivierung;
            txtEMailHinweis_Empfaenger.Enabled = blnTmpAktivierung;
            txtEMailHinweis_Kopie.Enabled = blnTmpAktivierung;
            txtEMailHinweis_Absender.Enabled = blnTmpAktivierung;
            txtEMailHinweis_SMTPServer.Enabled = blnTmpAktivierung;
            txtEMailHinweis_Anmeldename.Enabled = blnTmpAktivierung;
            txtEMailHinweis_Passwort.Enabled = blnTmpAktivierung;
            nudEMailHinweis_SMTPPort.Enabled = blnTmpAktivierung;
            chkEMailHinweis_SMTPSSL.Enabled = blnTmpAktivierung;
            btnEMailHinweis_Test.Enabled = blnTmpAktivierung;
        }
    }
}
