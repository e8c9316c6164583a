/*
 * Shows a modal dialog for editing one set of FTP connection settings. The caller sets the
 * properties before showing it. Load copies the fields into the controls, and OK copies the
 * trimmed control values back and sets DialogResult.OK, so the caller reads the properties after
 * that result. The timeout box and the rename and upload-check boxes are editable only if the
 * caller assigned the matching property. The login test uses the current control values, not the
 * stored fields, and can offer to take over a fingerprint that the test reports as new.
 */
using TaldeVik;
using MiroRo;
using HISForm;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace HisGui.FTP
{
	public class frmFTPEinstellungen : AI_Form
	{
		/// <summary>
		/// Activated fires every time the window gains focus, so this flag keeps the title suffix
		/// from being appended again on each activation.
		/// </summary>
		private bool m_bTexteOK;

		/// <summary>
		/// Set only by the Timeout setter; decides both whether the timeout box is editable and
		/// whether OK reads it.
		/// </summary>
		private bool m_bTimeoutEnabled;

		private bool m_bRenameFileEnabled;

		private bool m_bCheckUploadEnabled;

		private AI_FTP.AI_FTPArt m_iArt;

		private string m_strServer;

		private string m_strBenutzer;

		private string m_strPasswort;

		/// <summary>
		/// Used when the caller never assigns Port, so the dialog starts with the plain FTP
		/// standard port.
		/// </summary>
		private int m_iPort = AI_FTP.getStandardPort(AI_FTP.AI_FTPArt.FTP);

		private bool m_bPassiv;

		private string m_strVerzeichnis1;

		private string m_strVerzeichnis2;

		private string m_strVerzeichnis3;

		private string m_strFingerprint;

		private int m_iTimeout = AI_FTP.getStandardTimeOut();

		private bool m_bRenameFile;

		private bool m_bCheckUpload;

		private string m_strTitelzusatz = "";

		/// <summary>
		/// Default directory captions; the setLabelVerzeichnis methods replace them, and they reach
		/// the labels on the first Activated.
		/// </summary>
		private string m_strLabelVerzeichnis1 = DBCode.DBGetText(25, 48, 13);

		private string m_strLabelVerzeichnis2 = DBCode.DBGetText(25, 48, 14);

		private string m_strLabelVerzeichnis3 = DBCode.DBGetText(25, 48, 15);

		/// <summary>
		/// Stays true until Load has filled the controls, so setting SelectedIndex there does not
		/// trigger the port prompt.
		/// </summary>
		private bool m_bStartUp = true;

		private IContainer components;

		private ComboBox cbFtpArt;

		private TextBox txtFingerprint;

		private TextBox txtVerzeichnis3;

		private TextBox txtVerzeichnis2;

		private TextBox txtPort;

		private TextBox txtVerzeichnis1;

		private TextBox txtPasswort;

		private TextBox txtAnmeldename;

		private TextBox txtServer;

		private AI_Button btnOK;

		private AI_Button btnAbbruch;

		internal AI_Label AI_Label6;

		internal AI_Label aI_Label1;

		internal AI_Label aI_Label2;

		internal AI_Label aI_Label3;

		internal AI_Label lblVerzeichnis1;

		internal AI_Label lblVerzeichnis2;

		internal AI_Label lblVerzeichnis3;

		internal AI_Label aI_Label8;

		internal AI_Label aI_Label9;

		internal AI_CheckBox chkPassiv;

		private AI_Button btnLoginTest;

		internal AI_Label lblFTPLoginTest;

		internal AI_Label lblInfo;

		internal AI_CheckBox chkRenameFile;

		internal AI_CheckBox chkCheckUpload;

		internal AI_Label lblTimeout;

		private TextBox txtTimeout;

		public frmFTPEinstellungen()
		{
			InitializeComponent();
		}

		public void setTitelzusatz(string strTitelzusatz)
		{
			m_strTitelzusatz = strTitelzusatz;
		}

		public void setLabelVerzeichnis1(string strLabelVerzeichnis1)
		{
			m_strLabelVerzeichnis1 = strLabelVerzeichnis1;
		}

		/// <summary>
		/// An empty caption hides this directory row at once; any other caption shows it. Assigning
		/// Verzeichnis2 afterwards shows the row again, even if the caption was empty.
		/// </summary>
		public void setLabelVerzeichnis2(string strLabelVerzeichnis2)
		{
			m_strLabelVerzeichnis2 = strLabelVerzeichnis2;
			lblVerzeichnis2.Visible = strLabelVerzeichnis2 != string.Empty;
			txtVerzeichnis2.Visible = strLabelVerzeichnis2 != string.Empty;
		}

		public void setLabelVerzeichnis3(string strLabelVerzeichnis3)
		{
			m_strLabelVerzeichnis3 = strLabelVerzeichnis3;
			lblVerzeichnis3.Visible = strLabelVerzeichnis3 != string.Empty;
			txtVerzeichnis3.Visible = strLabelVerzeichnis3 != string.Empty;
		}

		public AI_FTP.AI_FTPArt Art
		{
			get
			{
				return m_iArt;
			}
			set
			{
				m_iArt = value;
			}
		}

		/// <summary>
		/// The integer is the position in cbFtpArt, because Load uses it directly as SelectedIndex.
		/// </summary>
		public int ArtInt
		{
			get
			{
				return (int)m_iArt;
			}
			set
			{
				m_iArt = (AI_FTP.AI_FTPArt)value;
			}
		}

		public string Server
		{
			get
			{
				return m_strServer;
			}
			set
			{
				m_strServer = value;
			}
		}

		public string Benutzer
		{
			get
			{
				return m_strBenutzer;
			}
			set
			{
				m_strBenutzer = value;
			}
		}

		public string Passwort
		{
			get
			{
				return m_strPasswort;
			}
			set
			{
				m_strPasswort = value;
			}
		}

		public int Port
		{
			get
			{
				return m_iPort;
			}
			set
			{
				m_iPort = value;
			}
		}

		public bool Passiv
		{
			get
			{
				return m_bPassiv;
			}
			set
			{
				m_bPassiv = value;
			}
		}

		public string Verzeichnis1
		{
			get
			{
				return m_strVerzeichnis1;
			}
			set
			{
				m_strVerzeichnis1 = value;
			}
		}

		public string Verzeichnis2
		{
			get
			{
				return m_strVerzeichnis2;
			}
			set
			{
				m_strVerzeichnis2 = value;
				// Assigning any value, including an empty string, makes the second directory row
				// visible.
				lblVerzeichnis2.Visible = true;
				txtVerzeichnis2.Visible = true;
			}
		}

		public string Verzeichnis3
		{
			get
			{
				return m_strVerzeichnis3;
			}
			set
			{
				m_strVerzeichnis3 = value;
				lblVerzeichnis3.Visible = true;
				txtVerzeichnis3.Visible = true;
			}
		}

		public string Fingerprint
		{
			get
			{
				return m_strFingerprint;
			}
			set
			{
				m_strFingerprint = value;
			}
		}

		public int Timeout
		{
			get
			{
				return m_iTimeout;
			}
			set
			{
				m_iTimeout = value;
				// If Timeout is never assigned, the box stays disabled and OK keeps the default
				// timeout.
				m_bTimeoutEnabled = true;
			}
		}

		public bool RenameFile
		{
			get
			{
				return m_bRenameFile;
			}
			set
			{
				m_bRenameFile = value;
				m_bRenameFileEnabled = true;
			}
		}

		public bool CheckUpload
		{
			get
			{
				return m_bCheckUpload;
			}
			set
			{
				m_bCheckUpload = value;
				m_bCheckUploadEnabled = true;
			}
		}

		/// <summary>
		/// A change of type offers the standard port for it if the port box is empty or holds
		/// another number. The fingerprint box is usable only for index 0's alternatives, so
		/// switching to index 0 clears it.
		/// </summary>
		private void cbFtpArt_SelectedIndexChanged(object sender, EventArgs e)
		{
			AI_FTP.AI_FTPArt ftpArt = (AI_FTP.AI_FTPArt)cbFtpArt.SelectedIndex;
			if (!m_bStartUp)
			{
				int standardPort = AI_FTP.getStandardPort(ftpArt);
				if (txtPort.Text.Trim() == string.Empty || Convert.ToInt32(txtPort.Text.Trim()) != standardPort)
				{
					if (MessageBox.Show("Der Standard-Port für die gewählte FTP-Art ist " + standardPort + ". Soll dieser Wert als Port eingetragen werden?\r\n\r\n", "HINWEIS", MessageBoxButtons.YesNo) == DialogResult.Yes)
					{
						txtPort.Text = standardPort.ToString();
					}
				}
			}
			txtFingerprint.Enabled = ((ftpArt != 0) ? true : false);
			if (!txtFingerprint.Enabled)
			{
				txtFingerprint.Text = "";
			}
		}

		private void frmFTPEinstellungen_Load(object sender, EventArgs e)
		{
			// This fires SelectedIndexChanged while m_bStartUp is still true, so the fingerprint
			// box gets enabled without any prompt.
			cbFtpArt.SelectedIndex = (int)m_iArt;
			txtServer.Text = m_strServer;
			txtAnmeldename.Text = m_strBenutzer;
			txtPasswort.Text = m_strPasswort;
			txtPort.Text = m_iPort.ToString();
			chkPassiv.Checked = m_bPassiv;
			txtFingerprint.Text = m_strFingerprint;
			txtFingerprint.Enabled = cbFtpArt.SelectedIndex != 0;
			txtTimeout.Text = m_iTimeout.ToString();
			txtTimeout.Enabled = m_bTimeoutEnabled;
			chkRenameFile.Checked = m_bRenameFile;
			chkRenameFile.Enabled = m_bRenameFileEnabled;
			chkCheckUpload.Checked = m_bCheckUpload;
			chkCheckUpload.Enabled = m_bCheckUploadEnabled;
			txtVerzeichnis1.Text = m_strVerzeichnis1;
			txtVerzeichnis2.Text = m_strVerzeichnis2;
			txtVerzeichnis3.Text = m_strVerzeichnis3;
			// Cleared last, so only later user changes of the type can raise the port question.
			m_bStartUp = false;
		}

		/// <summary>
		/// Lets only digits and backspace through; with MaxLength 5 the port stays between 0 and
		/// 99999.
		/// </summary>
		private void txtPort_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\b')
			{
				e.Handled = false;
			}
			else if (!char.IsDigit(e.KeyChar))
			{
				e.Handled = true;
			}
		}

		private void txtTimeout_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\b')
			{
				e.Handled = false;
			}
			else if (!char.IsDigit(e.KeyChar))
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// The whole form is disabled and repainted so that the wait text shows during the blocking
		/// connection test.
		/// </summary>
		private void btnLoginTest_Click(object sender, EventArgs e)
		{
			Enabled = false;
			lblFTPLoginTest.Text = "Bitte warten ...";
			Refresh();
			AI_FTP.AI_FTPArt ftpArt = (AI_FTP.AI_FTPArt)cbFtpArt.SelectedIndex;
			// An empty port box is passed as 0.
			int iPort = ((txtPort.Text.Trim() != string.Empty) ? Convert.ToInt32(txtPort.Text.Trim()) : 0);
			// Goes in as the known fingerprint and comes back by ref; bNeu reports whether the
			// test returned a new value.
			string strFile = txtFingerprint.Text.Trim();
			bool bNeu = false;
			AI_FTP.setShowErrorMsg(bShowErrorMsg: true);
			AI_FTP.setGiveUpSecurity(bGiveUpSecurity: false);
			// The test always uses the standard timeout, not the value in the timeout box. If the
			// test fails, nothing more is shown here.
			if (AI_FTP.TestConnection(txtServer.Text.Trim(), txtAnmeldename.Text.Trim(), txtPasswort.Text.Trim(), iPort, chkPassiv.Checked, AI_FTP.getProtokoll(ftpArt), AI_FTP.getFtpSecure(ftpArt), ref strFile, ref bNeu, AI_FTP.getStandardTimeOut(), ""))
			{
				if (bNeu)
				{
					if (MessageBox.Show("Es wurde ein neuer Fingerprint ermittelt. Soll der neue Wert übernommen werden?\r\n\r\n" + strFile, "HINWEIS", MessageBoxButtons.YesNo) == DialogResult.Yes)
					{
						txtFingerprint.Text = strFile;
					}
				}
				else
				{
					MessageBox.Show("OK");
				}
			}
			lblFTPLoginTest.Text = "";
			Enabled = true;
		}

		/// <summary>
		/// An empty port is stored as 0. The timeout and the two checkboxes are read back only when
		/// enabled; otherwise the values the caller assigned are kept.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			m_iArt = (AI_FTP.AI_FTPArt)cbFtpArt.SelectedIndex;
			m_strServer = txtServer.Text.Trim();
			m_strBenutzer = txtAnmeldename.Text.Trim();
			m_strPasswort = txtPasswort.Text.Trim();
			m_iPort = ((txtPort.Text.Trim() != string.Empty) ? Convert.ToInt32(txtPort.Text.Trim()) : 0);
			m_bPassiv = chkPassiv.Checked;
			m_strVerzeichnis1 = txtVerzeichnis1.Text.Trim();
			m_strVerzeichnis2 = txtVerzeichnis2.Text.Trim();
			m_strVerzeichnis3 = txtVerzeichnis3.Text.Trim();
			m_strFingerprint = txtFingerprint.Text.Trim();
			m_iTimeout = ((m_bTimeoutEnabled && txtTimeout.Text.Trim() != string.Empty) ? Convert.ToInt32(txtTimeout.Text) : m_iTimeout);
			m_bRenameFile = (m_bRenameFileEnabled ? chkRenameFile.Checked : m_bRenameFile);
			m_bCheckUpload = (m_bCheckUploadEnabled ? chkCheckUpload.Checked : m_bCheckUpload);
			base.DialogResult = DialogResult.OK;
			Close();
		}

		private void btnAbbruch_Click(object sender, EventArgs e)
		{
			base.DialogResult = DialogResult.Cancel;
			Close();
		}

		/// <summary>
		/// Applies the title suffix and the directory captions once. Captions set after the first
		/// activation do not reach the labels.
		/// </summary>
		private void frmFTPEinstellungen_Activated(object sender, EventArgs e)
		{
			if (!m_bTexteOK)
			{
				Text = Text + " " + m_strTitelzusatz;
				lblVerzeichnis1.Text = m_strLabelVerzeichnis1;
				lblVerzeichnis2.Text = m_strLabelVerzeichnis2;
				lblVerzeichnis3.Text = m_strLabelVerzeichnis3;
				m_bTexteOK = true;
			}
		}

		/// <summary>
		/// Disposes the designer container before the base form.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the designer layout. The order of the cbFtpArt items matters, because the
		/// handlers cast SelectedIndex straight to AI_FTP.AI_FTPArt. The second and third directory
		/// rows and the timeout and checkbox controls start hidden or disabled until the code above
		/// turns them on.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbFtpArt = new System.Windows.Forms.ComboBox();
			this.txtFingerprint = new System.Windows.Forms.TextBox();
			this.txtVerzeichnis3 = new System.Windows.Forms.TextBox();
			this.txtVerzeichnis2 = new System.Windows.Forms.TextBox();
			this.txtPort = new System.Windows.Forms.TextBox();
			this.txtVerzeichnis1 = new System.Windows.Forms.TextBox();
			this.txtPasswort = new System.Windows.Forms.TextBox();
			this.txtAnmeldename = new System.Windows.Forms.TextBox();
			this.txtServer = new System.Windows.Forms.TextBox();
			this.btnOK = new HISForm.AI_Button();
			this.btnAbbruch = new HISForm.AI_Button();
			this.AI_Label6 = new HISForm.AI_Label();
			this.aI_Label1 = new HISForm.AI_Label();
			this.aI_Label2 = new HISForm.AI_Label();
			this.aI_Label3 = new HISForm.AI_Label();
			this.lblVerzeichnis1 = new HISForm.AI_Label();
			this.lblVerzeichnis2 = new HISForm.AI_Label();
			this.lblVerzeichnis3 = new HISForm.AI_Label();
			this.aI_Label8 = new HISForm.AI_Label();
			this.aI_Label9 = new HISForm.AI_Label();
			this.chkPassiv = new HISForm.AI_CheckBox();
			this.btnLoginTest = new HISForm.AI_Button();
			this.lblFTPLoginTest = new HISForm.AI_Label();
			this.lblInfo = new HISForm.AI_Label();
			this.chkRenameFile = new HISForm.AI_CheckBox();
			this.chkCheckUpload = new HISForm.AI_CheckBox();
			this.lblTimeout = new HISForm.AI_Label();
			this.txtTimeout = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			this.cbFtpArt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbFtpArt.FormattingEnabled = true;
			this.cbFtpArt.Items.AddRange(new object[4]
			{
				"FTP ",
				"FTPS TLS/SSL implizit",
				"FTPS TLS/SSL explizit",
				"SFTP SSH2"
			});
			this.cbFtpArt.Location = new System.Drawing.Point(132, 48);
			this.cbFtpArt.Name = "cbFtpArt";
			this.cbFtpArt.Size = new System.Drawing.Size(320, 21);
			this.cbFtpArt.TabIndex = 2;
			this.cbFtpArt.SelectedIndexChanged += new System.EventHandler(cbFtpArt_SelectedIndexChanged);
			this.txtFingerprint.Location = new System.Drawing.Point(132, 153);
			this.txtFingerprint.Name = "txtFingerprint";
			this.txtFingerprint.Size = new System.Drawing.Size(320, 20);
			this.txtFingerprint.TabIndex = 10;
			this.txtVerzeichnis3.Location = new System.Drawing.Point(132, 343);
			this.txtVerzeichnis3.Name = "txtVerzeichnis3";
			this.txtVerzeichnis3.Size = new System.Drawing.Size(320, 20);
			this.txtVerzeichnis3.TabIndex = 23;
			this.txtVerzeichnis3.Visible = false;
			this.txtVerzeichnis2.Location = new System.Drawing.Point(132, 317);
			this.txtVerzeichnis2.Name = "txtVerzeichnis2";
			this.txtVerzeichnis2.Size = new System.Drawing.Size(320, 20);
			this.txtVerzeichnis2.TabIndex = 21;
			this.txtVerzeichnis2.Visible = false;
			this.txtPort.Location = new System.Drawing.Point(132, 179);
			this.txtPort.MaxLength = 5;
			this.txtPort.Name = "txtPort";
			this.txtPort.Size = new System.Drawing.Size(92, 20);
			this.txtPort.TabIndex = 12;
			this.txtPort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(txtPort_KeyPress);
			this.txtVerzeichnis1.Location = new System.Drawing.Point(132, 291);
			this.txtVerzeichnis1.Name = "txtVerzeichnis1";
			this.txtVerzeichnis1.Size = new System.Drawing.Size(320, 20);
			this.txtVerzeichnis1.TabIndex = 19;
			this.txtPasswort.Location = new System.Drawing.Point(132, 127);
			this.txtPasswort.Name = "txtPasswort";
			this.txtPasswort.PasswordChar = '*';
			this.txtPasswort.Size = new System.Drawing.Size(320, 20);
			this.txtPasswort.TabIndex = 8;
			this.txtPasswort.Text = "textBox3";
			this.txtAnmeldename.Location = new System.Drawing.Point(132, 101);
			this.txtAnmeldename.Name = "txtAnmeldename";
			this.txtAnmeldename.Size = new System.Drawing.Size(320, 20);
			this.txtAnmeldename.TabIndex = 6;
			this.txtServer.Location = new System.Drawing.Point(132, 75);
			this.txtServer.Name = "txtServer";
			this.txtServer.Size = new System.Drawing.Size(320, 20);
			this.txtServer.TabIndex = 4;
			this.btnOK.Location = new System.Drawing.Point(377, 447);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 25;
			this.btnOK.Text = "OK|32,1,100035";
			this.btnOK.Click += new System.EventHandler(btnOK_Click);
			this.btnAbbruch.Location = new System.Drawing.Point(15, 447);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
			this.btnAbbruch.TabIndex = 26;
			this.btnAbbruch.Text = "Abbrechen|32,1,100036";
			this.btnAbbruch.Click += new System.EventHandler(btnAbbruch_Click);
			this.AI_Label6.AutoSize = true;
			this.AI_Label6.Location = new System.Drawing.Point(12, 51);
			this.AI_Label6.Name = "AI_Label6";
			this.AI_Label6.Size = new System.Drawing.Size(64, 13);
			this.AI_Label6.TabIndex = 1;
			this.AI_Label6.Text = "Art|25, 48, 3";
			this.AI_Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.aI_Label1.AutoSize = true;
			this.aI_Label1.Location = new System.Drawing.Point(12, 78);
			this.aI_Label1.Name = "aI_Label1";
			this.aI_Label1.Size = new System.Drawing.Size(82, 13);
			this.aI_Label1.TabIndex = 3;
			this.aI_Label1.Text = "Server|25, 48, 4";
			this.aI_Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.aI_Label2.AutoSize = true;
			this.aI_Label2.Location = new System.Drawing.Point(12, 104);
			this.aI_Label2.Name = "aI_Label2";
			this.aI_Label2.Size = new System.Drawing.Size(118, 13);
			this.aI_Label2.TabIndex = 5;
			this.aI_Label2.Text = "Anmeldename|25, 48, 5";
			this.aI_Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.aI_Label3.AutoSize = true;
			this.aI_Label3.Location = new System.Drawing.Point(12, 130);
			this.aI_Label3.Name = "aI_Label3";
			this.aI_Label3.Size = new System.Drawing.Size(94, 13);
			this.aI_Label3.TabIndex = 7;
			this.aI_Label3.Text = "Passwort|25, 48, 6";
			this.aI_Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblVerzeichnis1.AutoSize = true;
			this.lblVerzeichnis1.Location = new System.Drawing.Point(12, 294);
			this.lblVerzeichnis1.Name = "lblVerzeichnis1";
			this.lblVerzeichnis1.Size = new System.Drawing.Size(120, 13);
			this.lblVerzeichnis1.TabIndex = 18;
			this.lblVerzeichnis1.Text = "Verzeichnis 1|25, 48, 13";
			this.lblVerzeichnis1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblVerzeichnis2.AutoSize = true;
			this.lblVerzeichnis2.Location = new System.Drawing.Point(12, 320);
			this.lblVerzeichnis2.Name = "lblVerzeichnis2";
			this.lblVerzeichnis2.Size = new System.Drawing.Size(120, 13);
			this.lblVerzeichnis2.TabIndex = 20;
			this.lblVerzeichnis2.Text = "Verzeichnis 2|25, 48, 14";
			this.lblVerzeichnis2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblVerzeichnis2.Visible = false;
			this.lblVerzeichnis3.AutoSize = true;
			this.lblVerzeichnis3.Location = new System.Drawing.Point(12, 346);
			this.lblVerzeichnis3.Name = "lblVerzeichnis3";
			this.lblVerzeichnis3.Size = new System.Drawing.Size(120, 13);
			this.lblVerzeichnis3.TabIndex = 22;
			this.lblVerzeichnis3.Text = "Verzeichnis 3|25, 48, 15";
			this.lblVerzeichnis3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblVerzeichnis3.Visible = false;
			this.aI_Label8.AutoSize = true;
			this.aI_Label8.Location = new System.Drawing.Point(12, 156);
			this.aI_Label8.Name = "aI_Label8";
			this.aI_Label8.Size = new System.Drawing.Size(100, 13);
			this.aI_Label8.TabIndex = 9;
			this.aI_Label8.Text = "Fingerprint|25, 48, 7";
			this.aI_Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.aI_Label9.AutoSize = true;
			this.aI_Label9.Location = new System.Drawing.Point(12, 182);
			this.aI_Label9.Name = "aI_Label9";
			this.aI_Label9.Size = new System.Drawing.Size(70, 13);
			this.aI_Label9.TabIndex = 11;
			this.aI_Label9.Text = "Port|25, 48, 8";
			this.aI_Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.chkPassiv.AutoSize = true;
			this.chkPassiv.Location = new System.Drawing.Point(132, 205);
			this.chkPassiv.Name = "chkPassiv";
			this.chkPassiv.Size = new System.Drawing.Size(145, 17);
			this.chkPassiv.TabIndex = 14;
			this.chkPassiv.Text = "Passiver Modus|25, 48, 9";
			this.btnLoginTest.Location = new System.Drawing.Point(377, 369);
			this.btnLoginTest.Name = "btnLoginTest";
			this.btnLoginTest.Size = new System.Drawing.Size(75, 23);
			this.btnLoginTest.TabIndex = 27;
			this.btnLoginTest.Text = "Login-Test|25, 48, 16";
			this.btnLoginTest.Click += new System.EventHandler(btnLoginTest_Click);
			this.lblFTPLoginTest.Font = new System.Drawing.Font("Microsoft Sans Serif", 20.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.lblFTPLoginTest.Location = new System.Drawing.Point(15, 400);
			this.lblFTPLoginTest.Name = "lblFTPLoginTest";
			this.lblFTPLoginTest.Size = new System.Drawing.Size(437, 39);
			this.lblFTPLoginTest.TabIndex = 24;
			this.lblFTPLoginTest.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblInfo.Location = new System.Drawing.Point(12, 12);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(440, 30);
			this.lblInfo.TabIndex = 0;
			this.lblInfo.Text = "Bitte tragen Sie die Zugangsdaten für den zu nutzenden FTP-Bereich ein.|25, 48, 2";
			this.chkRenameFile.AutoSize = true;
			this.chkRenameFile.Enabled = false;
			this.chkRenameFile.Location = new System.Drawing.Point(132, 251);
			this.chkRenameFile.Name = "chkRenameFile";
			this.chkRenameFile.Size = new System.Drawing.Size(221, 17);
			this.chkRenameFile.TabIndex = 16;
			this.chkRenameFile.Text = "Upload mit temporärem Namen|25, 48, 11";
			this.chkCheckUpload.AutoSize = true;
			this.chkCheckUpload.Enabled = false;
			this.chkCheckUpload.Location = new System.Drawing.Point(132, 271);
			this.chkCheckUpload.Name = "chkCheckUpload";
			this.chkCheckUpload.Size = new System.Drawing.Size(225, 17);
			this.chkCheckUpload.TabIndex = 17;
			this.chkCheckUpload.Text = "Dateigröße nach Upload prüfen|25, 48, 12";
			this.lblTimeout.AutoSize = true;
			this.lblTimeout.Location = new System.Drawing.Point(12, 228);
			this.lblTimeout.Name = "lblTimeout";
			this.lblTimeout.Size = new System.Drawing.Size(95, 13);
			this.lblTimeout.TabIndex = 13;
			this.lblTimeout.Text = "Timeout|25, 48, 10";
			this.lblTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.txtTimeout.Enabled = false;
			this.txtTimeout.Location = new System.Drawing.Point(132, 225);
			this.txtTimeout.MaxLength = 5;
			this.txtTimeout.Name = "txtTimeout";
			this.txtTimeout.Size = new System.Drawing.Size(92, 20);
			this.txtTimeout.TabIndex = 15;
			this.txtTimeout.KeyPress += new System.Windows.Forms.KeyPressEventHandler(txtTimeout_KeyPress);
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			base.ClientSize = new System.Drawing.Size(464, 481);
			base.Controls.Add(this.chkPassiv);
			base.Controls.Add(this.lblTimeout);
			base.Controls.Add(this.txtTimeout);
			base.Controls.Add(this.chkCheckUpload);
			base.Controls.Add(this.chkRenameFile);
			base.Controls.Add(this.lblInfo);
			base.Controls.Add(this.lblFTPLoginTest);
			base.Controls.Add(this.btnLoginTest);
			base.Controls.Add(this.aI_Label9);
			base.Controls.Add(this.aI_Label8);
			base.Controls.Add(this.lblVerzeichnis3);
			base.Controls.Add(this.lblVerzeichnis2);
			base.Controls.Add(this.lblVerzeichnis1);
			base.Controls.Add(this.aI_Label3);
			base.Controls.Add(this.aI_Label2);
			base.Controls.Add(this.aI_Label1);
			base.Controls.Add(this.AI_Label6);
			base.Controls.Add(this.btnOK);
			base.Controls.Add(this.btnAbbruch);
			base.Controls.Add(this.cbFtpArt);
			base.Controls.Add(this.txtFingerprint);
			base.Controls.Add(this.txtVerzeichnis3);
			base.Controls.Add(this.txtVerzeichnis2);
			base.Controls.Add(this.txtPort);
			base.Controls.Add(this.txtVerzeichnis1);
			base.Controls.Add(this.txtPasswort);
			base.Controls.Add(this.txtAnmeldename);
			base.Controls.Add(this.txtServer);
			base.Name = "frmFTPEinstellungen";
			base.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "FTP-Einstellungen|25, 48, 1";
			this.Activated += new System.EventHandler(frmFTPEinstellungen_Activated);
			this.Load += new System.EventHandler(frmFTPEinstellungen_Load);
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
