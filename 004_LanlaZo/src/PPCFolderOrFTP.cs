/*
 * Lets the user choose whether data is imported from (or, in export mode, saved to) a local folder
 * or an FTP server, and stores that choice in INI entries along with the folder path and FTP
 * connection settings. On load, the stored mode, folder and server name fill the radio buttons and
 * the two bordered labels. The folder and FTP buttons edit those labels; the FTP button does so
 * through a settings dialog that is created on first use and kept in m_EinstellungenFTP. On OK,
 * the mode flag, the folder and, if that dialog was opened, each FTP setting are written back.
 * m_bExport picks every INI key, so it must be set before the form loads.
 */
#pragma warning disable 1591
namespace LanlaZo
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
  
    public class PPCFolderOrFTP : HISForm.AI_Form
    {
        private Button m_BtnOK;
        private Button m_BtnAbbrechen;
        public RadioButton m_radioButtonFolder;
        public RadioButton m_radioButtonFTP;
        public HISForm.AI_Label m_LblText;
        public HISForm.AI_Label m_LblFolder;
        public HISForm.AI_Label m_LblFTP;
        private Button m_BtnFolder;
        private Button m_BtnFTP;
        /// <summary>
        /// When true (the constructor default), the folder button opens a folder browser. When
        /// false, the button does nothing, so the folder label keeps the value read on load.
        /// </summary>
        protected bool m_bFolderDialog;
        /// <summary>
        /// Chooses between the export and import sets of INI keys in every handler and switches the
        /// captions in Load. Load reads it, so callers set it before showing the form. BtnFTP_Click
        /// may flip it temporarily and restores it before the settings dialog opens.
        /// </summary>
        public bool m_bExport;
        /// <summary>
        /// FTP settings dialog, null until the FTP button is first clicked. Whether it exists
        /// decides if BtnOK_Click writes the FTP entries. Later clicks replace it, and it is
        /// disposed when the form closes.
        /// </summary>
        private HisGui.FTP.frmFTPEinstellungen m_EinstellungenFTP;
        private Container components;

        public PPCFolderOrFTP()
        {
            this.InitializeComponent();

            // Defaults are folder browsing on, import mode and no settings dialog yet. Callers
            // change m_bExport after construction but before Load.
            m_bFolderDialog = true;
            m_bExport = false;
            m_EinstellungenFTP = null;
        }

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

        #region Vom Windows Form-Designer generierter Code
        /// <summary>
        /// AcceptButton and CancelButton map Enter and Esc to OK and Abbrechen, and those buttons'
        /// DialogResult values close the modal dialog.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PPCFolderOrFTP));
            this.m_BtnOK = new System.Windows.Forms.Button();
            this.m_BtnAbbrechen = new System.Windows.Forms.Button();
            this.m_radioButtonFolder = new System.Windows.Forms.RadioButton();
            this.m_radioButtonFTP = new System.Windows.Forms.RadioButton();
            this.m_LblText = new HISForm.AI_Label();
            this.m_LblFolder = new HISForm.AI_Label();
            this.m_LblFTP = new HISForm.AI_Label();
            this.m_BtnFolder = new System.Windows.Forms.Button();
            this.m_BtnFTP = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // m_BtnOK
            // 
            this.m_BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.m_BtnOK.Location = new System.Drawing.Point(490, 205);
            this.m_BtnOK.Name = "m_BtnOK";
            this.m_BtnOK.Size = new System.Drawing.Size(73, 40);
            this.m_BtnOK.TabIndex = 7;
            this.m_BtnOK.Text = "&OK";
            this.m_BtnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // m_BtnAbbrechen
            // 
            this.m_BtnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_BtnAbbrechen.Location = new System.Drawing.Point(564, 205);
            this.m_BtnAbbrechen.Name = "m_BtnAbbrechen";
            this.m_BtnAbbrechen.Size = new System.Drawing.Size(71, 40);
            this.m_BtnAbbrechen.TabIndex = 8;
            this.m_BtnAbbrechen.Text = "&Abbrechen";
            // 
            // m_radioButtonFolder
            // 
            this.m_radioButtonFolder.Checked = true;
            this.m_radioButtonFolder.Location = new System.Drawing.Point(24, 92);
            this.m_radioButtonFolder.Name = "m_radioButtonFolder";
            this.m_radioButtonFolder.Size = new System.Drawing.Size(154, 39);
            this.m_radioButtonFolder.TabIndex = 1;
            this.m_radioButtonFolder.TabStop = true;
            this.m_radioButtonFolder.Text = "Importieren aus Verzeichnis";
            this.m_radioButtonFolder.UseVisualStyleBackColor = true;
            this.m_radioButtonFolder.CheckedChanged += new System.EventHandler(this.radioButtonFolder_CheckedChanged);
            // 
            // m_radioButtonFTP
            // 
            this.m_radioButtonFTP.Location = new System.Drawing.Point(24, 141);
            this.m_radioButtonFTP.Name = "m_radioButtonFTP";
            this.m_radioButtonFTP.Size = new System.Drawing.Size(117, 39);
            this.m_radioButtonFTP.TabIndex = 4;
            this.m_radioButtonFTP.Text = "Download von FTP";
            this.m_radioButtonFTP.UseVisualStyleBackColor = true;
            // 
            // m_LblText
            // 
            this.m_LblText.Location = new System.Drawing.Point(24, 33);
            this.m_LblText.Name = "m_LblText";
            this.m_LblText.Size = new System.Drawing.Size(589, 42);
            this.m_LblText.TabIndex = 0;
            this.m_LblText.Text = "Woher sollen die Stammdaten geladen werden? Bitte wählen Sie eine Option.";
            // 
            // m_LblFolder
            // 
            this.m_LblFolder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.m_LblFolder.Location = new System.Drawing.Point(184, 92);
            this.m_LblFolder.Name = "m_LblFolder";
            this.m_LblFolder.Size = new System.Drawing.Size(372, 39);
            this.m_LblFolder.TabIndex = 2;
            this.m_LblFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_LblFTP
            // 
            this.m_LblFTP.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.m_LblFTP.Location = new System.Drawing.Point(184, 141);
            this.m_LblFTP.Name = "m_LblFTP";
            this.m_LblFTP.Size = new System.Drawing.Size(372, 39);
            this.m_LblFTP.TabIndex = 5;
            this.m_LblFTP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // m_BtnFolder
            // 
            this.m_BtnFolder.Location = new System.Drawing.Point(562, 92);
            this.m_BtnFolder.Name = "m_BtnFolder";
            this.m_BtnFolder.Size = new System.Drawing.Size(73, 39);
            this.m_BtnFolder.TabIndex = 3;
            this.m_BtnFolder.Text = "A&uswählen";
            this.m_BtnFolder.Click += new System.EventHandler(this.BtnFolder_Click);
            // 
            // m_BtnFTP
            // 
            this.m_BtnFTP.Location = new System.Drawing.Point(562, 141);
            this.m_BtnFTP.Name = "m_BtnFTP";
            this.m_BtnFTP.Size = new System.Drawing.Size(73, 39);
            this.m_BtnFTP.TabIndex = 6;
            this.m_BtnFTP.Text = "Aus&wählen";
            this.m_BtnFTP.Click += new System.EventHandler(this.BtnFTP_Click);
            // 
            // PPCFolderOrFTP
            // 
            this.AcceptButton = this.m_BtnOK;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.CancelButton = this.m_BtnAbbrechen;
            this.ClientSize = new System.Drawing.Size(639, 258);
            this.Controls.Add(this.m_LblFTP);
            this.Controls.Add(this.m_LblFolder);
            this.Controls.Add(this.m_LblText);
            this.Controls.Add(this.m_radioButtonFTP);
            this.Controls.Add(this.m_radioButtonFolder);
            this.Controls.Add(this.m_BtnFolder);
            this.Controls.Add(this.m_BtnFTP);
            this.Controls.Add(this.m_BtnOK);
            this.Controls.Add(this.m_BtnAbbrechen);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PPCFolderOrFTP";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Verzeichnis oder FTP";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.PPCFolderOrFTP_FormClosed);
            this.Load += new System.EventHandler(this.PPCFolderOrFTP_Load);
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Only the folder radio button is wired to this handler. Both radio buttons share the form
        /// as container, so checking either one unchecks the other and raises this event, and both
        /// buttons' Enabled states follow the current choice.
        /// </summary>
        private void radioButtonFolder_CheckedChanged(object sender, EventArgs e)
        {
            m_BtnFolder.Enabled = m_radioButtonFolder.Checked;
            m_BtnFTP.Enabled = m_radioButtonFTP.Checked;
        }

        /// <summary>
        /// WinForms sets the form's DialogResult to the button's OK before raising Click. Assigning
        /// Retry here replaces it, so the modal dialog closes with Retry instead of OK.
        /// </summary>
        private void BtnOK_Click(object sender, EventArgs e)
        {
            if (m_radioButtonFolder.Checked == true)
            {
                string strKeyDVZFTP;

                if (m_bExport == true)
                {
                    strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ExportFTP;
                }
                else
                {
                    strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdatenFTP;
                }

                // The mode flag ("0" folder, "1" FTP) is written before validation, so the chosen
                // mode is stored even when the dialog ends with Retry.
                MiroRo.MiroRoNET.SetIniArbGlobal("0", PPCInventurMain.s_rfStrSectionPPC, strKeyDVZFTP); // Ini: Download von FTP
  
                // A blank or whitespace-only folder label counts as no folder, and nothing after
                // the mode flag is saved in that case.
                if (m_LblFolder.Text.Trim().Length == 0)
                {
                    MessageBox.Show(this, "Kein Verzeichnis ausgewählt.", String.Empty);
                    this.DialogResult = DialogResult.Retry;
                    return;
                }
            }
            else
            {
                string strKeyDVZFTP;

                if (m_bExport == true)
                {
                    strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ExportFTP;
                }
                else
                {
                    strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdatenFTP;
                }

                MiroRo.MiroRoNET.SetIniArbGlobal("1", PPCInventurMain.s_rfStrSectionPPC, strKeyDVZFTP); // Ini: Download von FTP

                // The FTP label only gets a server name from Load or from a confirmed settings
                // dialog, so an empty label means no server is known.
                if (m_LblFTP.Text.Trim().Length == 0)
                {
                    MessageBox.Show(this, "Zugangsdaten nicht vorhanden.", String.Empty);
                    this.DialogResult = DialogResult.Retry;
                    return;
                }
            }

            string strKey;

            if (m_bExport == true)
            {
                strKey = PPCInventurMain.s_rfStrKey_PPC_DVZ_Export;
            }
            else
            {
                strKey = PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdaten;
            }

            // Reached in both modes: the folder path is saved even when FTP was chosen, and the
            // FTP settings below are saved even when the folder was chosen.
            MiroRo.MiroRoNET.SetIniArbGlobal(m_LblFolder.Text.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKey); // Ini: Verzeichnis

            // Runs only when the settings dialog was opened while this form was shown; otherwise
            // the stored FTP entries are left untouched. The server is taken from the label, which
            // changes only when the settings dialog returns OK, not from the dialog's Server
            // property.
            if (m_EinstellungenFTP != null)
            {
                string strKeyFtpServer;

                if (m_bExport == true)
                {
                    strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Server;
                }
                else
                {
                    strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Server;
                }

                MiroRo.MiroRoNET.SetIniApp(m_LblFTP.Text.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKeyFtpServer); // Ini: FTP Server

                string strKeyFtpUser;

                if (m_bExport == true)
                {
                    strKeyFtpUser = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_User;
                }
                else
                {
                    strKeyFtpUser = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_User;
                }

                MiroRo.MiroRoNET.SetIniApp(m_EinstellungenFTP.Benutzer.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKeyFtpUser); // Ini: FTP Benutzer

                string strKeyFtpPwd;

                if (m_bExport == true)
                {
                    strKeyFtpPwd = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Pwd;
                }
                else
                {
                    strKeyFtpPwd = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Pwd;
                }

                MiroRo.MiroRoNET.SetIniApp(m_EinstellungenFTP.Passwort.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKeyFtpPwd); // Ini: FTP Passwort

                string strKeyFtpDVZ;

                if (m_bExport == true)
                {
                    strKeyFtpDVZ = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_RDVZ;
                }
                else
                {
                    strKeyFtpDVZ = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_RDVZ;
                }

                MiroRo.MiroRoNET.SetIniApp(m_EinstellungenFTP.Verzeichnis1.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKeyFtpDVZ); // Ini: FTP Remote-Verzeichnis

                string strKeyFtpPassive;

                if (m_bExport == true)
                {
                    strKeyFtpPassive = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Passiv;
                }
                else
                {
                    strKeyFtpPassive = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Passiv;
                }

                if (m_EinstellungenFTP.Passiv == true)
                {
                    MiroRo.MiroRoNET.SetIniApp("1", PPCInventurMain.s_rfStrSectionPPC, strKeyFtpPassive); // Ini: Verbindung passiv
                }
                else
                {
                    MiroRo.MiroRoNET.SetIniApp("0", PPCInventurMain.s_rfStrSectionPPC, strKeyFtpPassive); // Ini: Verbindung passiv
                }

                // Art combines protocol and security mode. It is split into two enum values stored
                // as integers, and BtnFTP_Click rebuilds Art from them with getFTPArt.
                MiroRo.AI_FTP.Protocol eProtokoll = MiroRo.AI_FTP.getProtokoll(m_EinstellungenFTP.Art);

                string strKeyProtocol;

                if (m_bExport == true)
                {
                    strKeyProtocol = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Protokoll;
                }
                else
                {
                    strKeyProtocol = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Protokoll;
                }

                MiroRo.MiroRoNET.SetIniApp(((int)eProtokoll).ToString(), PPCInventurMain.s_rfStrSectionPPC, strKeyProtocol); // Ini: FTP Protokoll

                MiroRo.AI_FTP.FtpSecure ftpSecure = MiroRo.AI_FTP.getFtpSecure(m_EinstellungenFTP.Art);

                string strKeyFtpSecure;

                if (m_bExport == true)
                {
                    strKeyFtpSecure = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Secure;
                }
                else
                {
                    strKeyFtpSecure = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Secure;
                }

                MiroRo.MiroRoNET.SetIniApp(((int)ftpSecure).ToString(), PPCInventurMain.s_rfStrSectionPPC, strKeyFtpSecure); // Ini: FTP Secure

                int nPort = m_EinstellungenFTP.Port;

                // A negative port means none was entered. It is replaced by the standard port for
                // the protocol and security pair, so a concrete number is stored.
                if (nPort < 0)
                {
                    nPort = MiroRo.AI_FTP.getStandardPort(eProtokoll, ftpSecure);
                }

                string strKeyPort;

                if (m_bExport == true)
                {
                    strKeyPort = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Port;
                }
                else
                {
                    strKeyPort = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Port;
                }

                MiroRo.MiroRoNET.SetIniApp(nPort.ToString(), PPCInventurMain.s_rfStrSectionPPC, strKeyPort); // Ini: FTP Port

                string strKeyFingerprint;

                if (m_bExport == true)
                {
                    strKeyFingerprint = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_FgPrint;
                }
                else
                {
                    strKeyFingerprint = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_FgPrint;
                }

                MiroRo.MiroRoNET.SetIniApp(m_EinstellungenFTP.Fingerprint.Trim(), PPCInventurMain.s_rfStrSectionPPC, strKeyFingerprint); // Ini: FTP Fingerprint
           }
        }

        /// <summary>
        /// The browser opens at the current label path when there is one, and only an OK result
        /// updates the label, so cancelling keeps the previous folder. The finally block disposes
        /// the browser even if showing it throws.
        /// </summary>
        private void BtnFolder_Click(object sender, EventArgs e)
        {
            if (m_bFolderDialog == true)
            {
                FolderBrowserDialog m_FolderBrowserDialog = null;

                try
                {
                    m_FolderBrowserDialog = new FolderBrowserDialog();
                    m_FolderBrowserDialog.Description = TaldeVik.DBCode.DBGetText(101, 5, 90); // Verzeichnis auswählen

                    string strFolderPath = (string)m_LblFolder.Text.Clone();
          
                    if (strFolderPath != String.Empty)
                    {
                        m_FolderBrowserDialog.SelectedPath = strFolderPath;
                    }

                    m_FolderBrowserDialog.ShowNewFolderButton = true;

                    if (m_FolderBrowserDialog.ShowDialog(this.Parent) == DialogResult.OK)
                    {
                        m_LblFolder.Text = m_FolderBrowserDialog.SelectedPath;
                    }
                }
                finally
                {
                    if (m_FolderBrowserDialog != null)
                    {
                        m_FolderBrowserDialog.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// On the first click this builds the settings dialog and fills it from the INI. On later
        /// clicks it copies the previous dialog's values into a new instance and disposes the old
        /// one, so edits made earlier in this form carry over. In both cases the label changes only
        /// when the dialog returns OK.
        /// </summary>
        private void BtnFTP_Click(object sender, EventArgs e)
        {
            if (m_EinstellungenFTP == null)
            {
                m_EinstellungenFTP = new HisGui.FTP.frmFTPEinstellungen();
                m_EinstellungenFTP.Server = m_LblFTP.Text.Trim();
                
                // When the label holds no server, the settings are seeded from the opposite mode's
                // entries. The server key is picked inversely to m_bExport, and m_bExport is
                // flipped below so the remaining reads use the other key set. Example: in export
                // mode with an empty label, server, user, password and the rest come from the
                // import keys.
                bool bReadINI = (m_EinstellungenFTP.Server == string.Empty);

                if (bReadINI == true)
                {
                    string strKeyFtpServer;

                    if (m_bExport == true)
                    {
                        strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Server;
                    }
                    else
                    {
                        strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Server;
                    }

                    m_EinstellungenFTP.Server = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpServer, string.Empty).Trim(); // Ini: FTP Server
                }

                // Keeps the real mode so it can be restored once all keys are read.
                bool bExportInvert = m_bExport;

                if (bReadINI == true)
                {
                    m_bExport = (m_bExport == true) ? (false) : (true); // Invertieren
                }

                string strKeyFtpUser;

                if (m_bExport == true)
                {
                    strKeyFtpUser = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_User;
                }
                else
                {
                    strKeyFtpUser = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_User;
                }

                m_EinstellungenFTP.Benutzer = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpUser, string.Empty).Trim(); // Ini: FTP Benutzer

                string strKeyFtpPwd;

                if (m_bExport == true)
                {
                    strKeyFtpPwd = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Pwd;
                }
                else
                {
                    strKeyFtpPwd = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Pwd;
                }

                m_EinstellungenFTP.Passwort = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpPwd, string.Empty).Trim(); // Ini: FTP Passwort
                
                string strKeyFtpDVZ;

                if (m_bExport == true)
                {
                    strKeyFtpDVZ = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_RDVZ;
                }
                else
                {
                    strKeyFtpDVZ = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_RDVZ;
                }

                m_EinstellungenFTP.Verzeichnis1 = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpDVZ, string.Empty).Trim(); // Ini: FTP Remote-Verzeichnis

                string strKeyFtpPassive;

                if (m_bExport == true)
                {
                    strKeyFtpPassive = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Passiv;
                }
                else
                {
                    strKeyFtpPassive = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Passiv;
                }

                // Stored as an integer: any value above zero means passive, and a missing entry
                // defaults to 0, meaning not passive.
                m_EinstellungenFTP.Passiv = (MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpPassive, 0) > 0) ? (true) : (false); // Ini: Verbindung passiv

                string strKeyProtocol;

                if (m_bExport == true)
                {
                    strKeyProtocol = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Protokoll;
                }
                else
                {
                    strKeyProtocol = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Protokoll;
                }

                // Missing protocol and security entries default to 0, which is cast straight to
                // the enum.
                MiroRo.AI_FTP.Protocol eProtokoll = (MiroRo.AI_FTP.Protocol)MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyProtocol, 0); // Ini: FTP Protokoll

                string strKeyFtpSecure;

                if (m_bExport == true)
                {
                    strKeyFtpSecure = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Secure;
                }
                else
                {
                    strKeyFtpSecure = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Secure;
                }

                MiroRo.AI_FTP.FtpSecure ftpSecure = (MiroRo.AI_FTP.FtpSecure)MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpSecure, 0); // Ini: FTP Secure

                m_EinstellungenFTP.Art = MiroRo.AI_FTP.getFTPArt(eProtokoll, ftpSecure);

                string strKeyPort;

                if (m_bExport == true)
                {
                    strKeyPort = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Port;
                }
                else
                {
                    strKeyPort = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Port;
                }

                // A missing port entry comes back as -1. Like any negative stored value, it is
                // replaced by the standard port for the protocol and security pair.
                m_EinstellungenFTP.Port = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyPort, -1); // Ini: FTP Port

                if (m_EinstellungenFTP.Port < 0)
                {
                    m_EinstellungenFTP.Port = MiroRo.AI_FTP.getStandardPort(eProtokoll, ftpSecure);
                }

                string strKeyFingerprint;

                if (m_bExport == true)
                {
                    strKeyFingerprint = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_FgPrint;
                }
                else
                {
                    strKeyFingerprint = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_FgPrint;
                }

                m_EinstellungenFTP.Fingerprint = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFingerprint, string.Empty).Trim(); // Ini: FTP Fingerprint

                // Restores the mode so BtnOK_Click and Load-independent later reads use this
                // form's own key set.
                m_bExport = bExportInvert;
            }
            else
            {
                // All eight settings are copied one by one. A field added to the settings dialog
                // must be copied here too, or it is lost on the second click.
                HisGui.FTP.frmFTPEinstellungen m_EinstellungenCopyFTP = new HisGui.FTP.frmFTPEinstellungen();

                m_EinstellungenCopyFTP.Server = m_EinstellungenFTP.Server;
                m_EinstellungenCopyFTP.Benutzer = m_EinstellungenFTP.Benutzer;
                m_EinstellungenCopyFTP.Passwort = m_EinstellungenFTP.Passwort;
                m_EinstellungenCopyFTP.Passiv = m_EinstellungenFTP.Passiv;
                m_EinstellungenCopyFTP.Verzeichnis1 = m_EinstellungenFTP.Verzeichnis1;
                m_EinstellungenCopyFTP.Art = m_EinstellungenFTP.Art;
                m_EinstellungenCopyFTP.Port = m_EinstellungenFTP.Port;
                m_EinstellungenCopyFTP.Fingerprint = m_EinstellungenFTP.Fingerprint;

                if (m_EinstellungenFTP != null)
                {
                    m_EinstellungenFTP.Dispose();
                }

                m_EinstellungenFTP = m_EinstellungenCopyFTP;
            }

            // Set on every open, because the instance may be new.
            m_EinstellungenFTP.setLabelVerzeichnis1("Verzeichnis auf FTP");

            if (m_EinstellungenFTP.ShowDialog(this) == DialogResult.OK)
            {
                m_LblFTP.Text = m_EinstellungenFTP.Server;
            }
        }

        /// <summary>
        /// If no mode entry is stored, the default is 1 (FTP) when s_bHIS_ERP is set and 0 (folder)
        /// otherwise. Any stored value above zero selects FTP.
        /// </summary>
        private void PPCFolderOrFTP_Load(object sender, EventArgs e)
        {
            bool bHIS_ERP = (PPCInventurMain.s_bHIS_ERP == false) ? (false) : (true);
            bool bDownloadFTP;

            string strKeyDVZFTP;

            if (m_bExport == true)
            {
                strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ExportFTP;
            }
            else
            {
                strKeyDVZFTP = PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdatenFTP;
            }

            if (MiroRo.MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, strKeyDVZFTP, Convert.ToInt32(bHIS_ERP)) > 0)
            {
                bDownloadFTP = true;
            }
            else
            {
                bDownloadFTP = false;
            }

            // Setting Checked to its current value raises no CheckedChanged, so the Enabled states
            // are set directly. Example: with folder mode stored, the folder radio is already
            // checked, and without these lines the FTP button would stay enabled.
            m_radioButtonFolder.Checked = !bDownloadFTP;
            m_BtnFolder.Enabled = !bDownloadFTP;
            m_radioButtonFTP.Checked = bDownloadFTP;
            m_BtnFTP.Enabled = bDownloadFTP;

            string strKey;

            if (m_bExport == true)
            {
                strKey = PPCInventurMain.s_rfStrKey_PPC_DVZ_Export;
            }
            else
            {
                strKey = PPCInventurMain.s_rfStrKey_PPC_DVZ_ImpStammdaten;
            }

            // The folder path comes from the ArbGlobal store and the FTP server from the App
            // store, matching where BtnOK_Click writes them.
            m_LblFolder.Text = MiroRo.MiroRoNET.GetIniArbGlobal(PPCInventurMain.s_rfStrSectionPPC, strKey, string.Empty); // Ini: Verzeichnis

            string strKeyFtpServer;

            if (m_bExport == true)
            {
                strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_Export_Server;
            }
            else
            {
                strKeyFtpServer = PPCInventurMain.s_rfStrKey_PPC_FTP_ImpStammdaten_Server;
            }

            m_LblFTP.Text = MiroRo.MiroRoNET.GetIniApp(PPCInventurMain.s_rfStrSectionPPC, strKeyFtpServer, string.Empty); // Ini: FTP Server

            // Only export mode changes the captions; the designer texts hold the import wording.
            if (m_bExport == true)
            {
                m_LblText.Text = "Wie sollen die Aufnahmen gespeichert werden ? Bitte wählen Sie eine Option.";
                m_radioButtonFolder.Text = "Speichern in Verzeichnis";
                m_radioButtonFTP.Text = "Upload auf FTP";
            }
        }

        /// <summary>
        /// Disposes the settings dialog, which is not in the components container. The folder
        /// browser needs nothing here because it is disposed after each use.
        /// </summary>
        private void PPCFolderOrFTP_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_EinstellungenFTP != null)
            {
                m_EinstellungenFTP.Dispose();
            }
        }
    }
}
#pragma warning restore 1591
