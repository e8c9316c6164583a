namespace HisGui.ELSTER
{
    partial class frmELSTER_Einstellungen
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmELSTER_Einstellungen));
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tpBenachrichtigungen = new System.Windows.Forms.TabPage();
            this.grpEMailHinweis = new System.Windows.Forms.GroupBox();
            this.aI_Label3 = new HISForm.AI_Label();
            this.nudEMailHinweis_SendenStatusTage = new System.Windows.Forms.NumericUpDown();
            this.nudEMailHinweis_SMTPPort = new System.Windows.Forms.NumericUpDown();
            this.chkEMailHinweis_SendenJN = new HISForm.AI_CheckBox();
            this.chkEMailHinweis_SMTPSSL = new HISForm.AI_CheckBox();
            this.Label43 = new System.Windows.Forms.Label();
            this.btnEMailHinweis_Test = new System.Windows.Forms.Button();
            this.txtEMailHinweis_Kopie = new System.Windows.Forms.TextBox();
            this.Label126 = new System.Windows.Forms.Label();
            this.txtEMailHinweis_SMTPServer = new System.Windows.Forms.TextBox();
            this.Label125 = new System.Windows.Forms.Label();
            this.txtEMailHinweis_Passwort = new System.Windows.Forms.TextBox();
            this.Label124 = new System.Windows.Forms.Label();
            this.txtEMailHinweis_Anmeldename = new System.Windows.Forms.TextBox();
            this.Label123 = new System.Windows.Forms.Label();
            this.txtEMailHinweis_Absender = new System.Windows.Forms.TextBox();
            this.Label122 = new System.Windows.Forms.Label();
            this.txtEMailHinweis_Empfaenger = new System.Windows.Forms.TextBox();
            this.Label121 = new System.Windows.Forms.Label();
            this.grpStartCenterHinweis = new System.Windows.Forms.GroupBox();
            this.radStartCenterHinweis_Modus0 = new HISForm.AI_RadioButton();
            this.lblStartCenterHinweis_ListeBenutzer = new HISForm.AI_Label();
            this.btnStartCenterHinweis_ListeBenutzer = new HISForm.AI_Button();
            this.radStartCenterHinweis_Modus4 = new HISForm.AI_RadioButton();
            this.radStartCenterHinweis_Modus3 = new HISForm.AI_RadioButton();
            this.lbStartCenterHinweis_ListeBenutzer = new System.Windows.Forms.ListBox();
            this.radStartCenterHinweis_Modus2 = new HISForm.AI_RadioButton();
            this.radStartCenterHinweis_Modus1 = new HISForm.AI_RadioButton();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.grpKomplettExport = new System.Windows.Forms.GroupBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage = new System.Windows.Forms.NumericUpDown();
            this.aI_Label2 = new HISForm.AI_Label();
            this.btnAbbruch = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN = new HISForm.AI_CheckBox();
            this.lblHinweisExportEinstellungen = new System.Windows.Forms.Label();
            this.tabControl1.SuspendLayout();
            this.tpBenachrichtigungen.SuspendLayout();
            this.grpEMailHinweis.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudEMailHinweis_SendenStatusTage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudEMailHinweis_SMTPPort)).BeginInit();
            this.grpStartCenterHinweis.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.grpKomplettExport.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tpBenachrichtigungen);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Location = new System.Drawing.Point(12, 12);
            this.tabControl1.Margin = new System.Windows.Forms.Padding(4);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(760, 524);
            this.tabControl1.TabIndex = 0;
            // 
            // tpBenachrichtigungen
            // 
            this.tpBenachrichtigungen.Controls.Add(this.grpEMailHinweis);
            this.tpBenachrichtigungen.Controls.Add(this.grpStartCenterHinweis);
            this.tpBenachrichtigungen.Location = new System.Drawing.Point(4, 25);
            this.tpBenachrichtigungen.Margin = new System.Windows.Forms.Padding(4);
            this.tpBenachrichtigungen.Name = "tpBenachrichtigungen";
            this.tpBenachrichtigungen.Padding = new System.Windows.Forms.Padding(4);
            this.tpBenachrichtigungen.Size = new System.Drawing.Size(752, 495);
            this.tpBenachrichtigungen.TabIndex = 0;
            this.tpBenachrichtigungen.Text = "Benachrichtigungen";
            this.tpBenachrichtigungen.UseVisualStyleBackColor = true;
            // 
            // grpEMailHinweis
            // 
            this.grpEMailHinweis.Controls.Add(this.aI_Label3);
            this.grpEMailHinweis.Controls.Add(this.nudEMailHinweis_SendenStatusTage);
            this.grpEMailHinweis.Controls.Add(this.nudEMailHinweis_SMTPPort);
            this.grpEMailHinweis.Controls.Add(this.chkEMailHinweis_SendenJN);
            this.grpEMailHinweis.Controls.Add(this.chkEMailHinweis_SMTPSSL);
            this.grpEMailHinweis.Controls.Add(this.Label43);
            this.grpEMailHinweis.Controls.Add(this.btnEMailHinweis_Test);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_Kopie);
            this.grpEMailHinweis.Controls.Add(this.Label126);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_SMTPServer);
            this.grpEMailHinweis.Controls.Add(this.Label125);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_Passwort);
            this.grpEMailHinweis.Controls.Add(this.Label124);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_Anmeldename);
            this.grpEMailHinweis.Controls.Add(this.Label123);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_Absender);
            this.grpEMailHinweis.Controls.Add(this.Label122);
            this.grpEMailHinweis.Controls.Add(this.txtEMailHinweis_Empfaenger);
            this.grpEMailHinweis.Controls.Add(this.Label121);
            this.grpEMailHinweis.Location = new System.Drawing.Point(12, 180);
            this.grpEMailHinweis.Margin = new System.Windows.Forms.Padding(4);
            this.grpEMailHinweis.Name = "grpEMailHinweis";
            this.grpEMailHinweis.Padding = new System.Windows.Forms.Padding(4);
            this.grpEMailHinweis.Size = new System.Drawing.Size(731, 307);
            this.grpEMailHinweis.TabIndex = 1;
            this.grpEMailHinweis.TabStop = false;
            this.grpEMailHinweis.Text = "Hinweis per E-Mail";
            // 
            // aI_Label3
            // 
            this.aI_Label3.Location = new System.Drawing.Point(7, 252);
            this.aI_Label3.Name = "aI_Label3";
            this.aI_Label3.Size = new System.Drawing.Size(720, 42);
            this.aI_Label3.TabIndex = 180;
            this.aI_Label3.Text = resources.GetString("aI_Label3.Text");
            // 
            // nudEMailHinweis_SendenStatusTage
            // 
            this.nudEMailHinweis_SendenStatusTage.Enabled = false;
            this.nudEMailHinweis_SendenStatusTage.Location = new System.Drawing.Point(289, 26);
            this.nudEMailHinweis_SendenStatusTage.Maximum = new decimal(new int[] { 14, 0, 0, 0 });
            this.nudEMailHinweis_SendenStatusTage.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudEMailHinweis_SendenStatusTage.Name = "nudEMailHinweis_SendenStatusTage";
            this.nudEMailHinweis_SendenStatusTage.Size = new System.Drawing.Size(56, 22);
            this.nudEMailHinweis_SendenStatusTage.TabIndex = 179;
            this.nudEMailHinweis_SendenStatusTage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudEMailHinweis_SendenStatusTage.Value = new decimal(new int[] { 7, 0, 0, 0 });
            // 
            // nudEMailHinweis_SMTPPort
            // 
            this.nudEMailHinweis_SMTPPort.Enabled = false;
            this.nudEMailHinweis_SMTPPort.Location = new System.Drawing.Point(130, 222);
            this.nudEMailHinweis_SMTPPort.Maximum = new decimal(new int[] { 10000, 0, 0, 0 });
            this.nudEMailHinweis_SMTPPort.Name = "nudEMailHinweis_SMTPPort";
            this.nudEMailHinweis_SMTPPort.Size = new System.Drawing.Size(64, 22);
            this.nudEMailHinweis_SMTPPort.TabIndex = 178;
            this.nudEMailHinweis_SMTPPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // chkEMailHinweis_SendenJN
            // 
            this.chkEMailHinweis_SendenJN.AutoSize = true;
            this.chkEMailHinweis_SendenJN.Location = new System.Drawing.Point(12, 28);
            this.chkEMailHinweis_SendenJN.Name = "chkEMailHinweis_SendenJN";
            this.chkEMailHinweis_SendenJN.Size = new System.Drawing.Size(439, 20);
            this.chkEMailHinweis_SendenJN.TabIndex = 176;
            this.chkEMailHinweis_SendenJN.Text = "Hinweis-E-Mail  senden, Status-E-Mail alle                       Tage senden *)";
            this.chkEMailHinweis_SendenJN.CheckedChanged += new System.EventHandler(this.chkEMailHinweis_SendenJN_CheckedChanged);
            // 
            // chkEMailHinweis_SMTPSSL
            // 
            this.chkEMailHinweis_SMTPSSL.AutoSize = true;
            this.chkEMailHinweis_SMTPSSL.Enabled = false;
            this.chkEMailHinweis_SMTPSSL.Location = new System.Drawing.Point(214, 224);
            this.chkEMailHinweis_SMTPSSL.Name = "chkEMailHinweis_SMTPSSL";
            this.chkEMailHinweis_SMTPSSL.Size = new System.Drawing.Size(52, 20);
            this.chkEMailHinweis_SMTPSSL.TabIndex = 175;
            this.chkEMailHinweis_SMTPSSL.Text = "SSL";
            // 
            // Label43
            // 
            this.Label43.AutoSize = true;
            this.Label43.BackColor = System.Drawing.Color.Transparent;
            this.Label43.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label43.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label43.Location = new System.Drawing.Point(9, 225);
            this.Label43.Name = "Label43";
            this.Label43.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label43.Size = new System.Drawing.Size(73, 16);
            this.Label43.TabIndex = 172;
            this.Label43.Text = "SMTP Port";
            // 
            // btnEMailHinweis_Test
            // 
            this.btnEMailHinweis_Test.Enabled = false;
            this.btnEMailHinweis_Test.Location = new System.Drawing.Point(284, 222);
            this.btnEMailHinweis_Test.Name = "btnEMailHinweis_Test";
            this.btnEMailHinweis_Test.Size = new System.Drawing.Size(166, 23);
            this.btnEMailHinweis_Test.TabIndex = 171;
            this.btnEMailHinweis_Test.Text = "Test-E-Mail versenden";
            this.btnEMailHinweis_Test.Click += new System.EventHandler(this.btnTestHinweisEMail_Click);
            // 
            // txtEMailHinweis_Kopie
            // 
            this.txtEMailHinweis_Kopie.AcceptsReturn = true;
            this.txtEMailHinweis_Kopie.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_Kopie.Enabled = false;
            this.txtEMailHinweis_Kopie.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_Kopie.Location = new System.Drawing.Point(130, 82);
            this.txtEMailHinweis_Kopie.MaxLength = 0;
            this.txtEMailHinweis_Kopie.Name = "txtEMailHinweis_Kopie";
            this.txtEMailHinweis_Kopie.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_Kopie.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_Kopie.TabIndex = 158;
            // 
            // Label126
            // 
            this.Label126.AutoSize = true;
            this.Label126.BackColor = System.Drawing.Color.Transparent;
            this.Label126.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label126.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label126.Location = new System.Drawing.Point(9, 85);
            this.Label126.Name = "Label126";
            this.Label126.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label126.Size = new System.Drawing.Size(61, 16);
            this.Label126.TabIndex = 168;
            this.Label126.Text = "Kopie an";
            // 
            // txtEMailHinweis_SMTPServer
            // 
            this.txtEMailHinweis_SMTPServer.AcceptsReturn = true;
            this.txtEMailHinweis_SMTPServer.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_SMTPServer.Enabled = false;
            this.txtEMailHinweis_SMTPServer.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_SMTPServer.Location = new System.Drawing.Point(130, 138);
            this.txtEMailHinweis_SMTPServer.MaxLength = 0;
            this.txtEMailHinweis_SMTPServer.Name = "txtEMailHinweis_SMTPServer";
            this.txtEMailHinweis_SMTPServer.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_SMTPServer.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_SMTPServer.TabIndex = 160;
            // 
            // Label125
            // 
            this.Label125.AutoSize = true;
            this.Label125.BackColor = System.Drawing.Color.Transparent;
            this.Label125.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label125.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label125.Location = new System.Drawing.Point(9, 113);
            this.Label125.Name = "Label125";
            this.Label125.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label125.Size = new System.Drawing.Size(108, 16);
            this.Label125.TabIndex = 167;
            this.Label125.Text = "Absender E-Mail";
            // 
            // txtEMailHinweis_Passwort
            // 
            this.txtEMailHinweis_Passwort.AcceptsReturn = true;
            this.txtEMailHinweis_Passwort.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_Passwort.Enabled = false;
            this.txtEMailHinweis_Passwort.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_Passwort.Location = new System.Drawing.Point(130, 194);
            this.txtEMailHinweis_Passwort.MaxLength = 0;
            this.txtEMailHinweis_Passwort.Name = "txtEMailHinweis_Passwort";
            this.txtEMailHinweis_Passwort.PasswordChar = '*';
            this.txtEMailHinweis_Passwort.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_Passwort.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_Passwort.TabIndex = 162;
            // 
            // Label124
            // 
            this.Label124.AutoSize = true;
            this.Label124.BackColor = System.Drawing.Color.Transparent;
            this.Label124.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label124.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label124.Location = new System.Drawing.Point(9, 197);
            this.Label124.Name = "Label124";
            this.Label124.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label124.Size = new System.Drawing.Size(63, 16);
            this.Label124.TabIndex = 166;
            this.Label124.Text = "Passwort";
            // 
            // txtEMailHinweis_Anmeldename
            // 
            this.txtEMailHinweis_Anmeldename.AcceptsReturn = true;
            this.txtEMailHinweis_Anmeldename.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_Anmeldename.Enabled = false;
            this.txtEMailHinweis_Anmeldename.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_Anmeldename.Location = new System.Drawing.Point(130, 166);
            this.txtEMailHinweis_Anmeldename.MaxLength = 0;
            this.txtEMailHinweis_Anmeldename.Name = "txtEMailHinweis_Anmeldename";
            this.txtEMailHinweis_Anmeldename.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_Anmeldename.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_Anmeldename.TabIndex = 161;
            // 
            // Label123
            // 
            this.Label123.AutoSize = true;
            this.Label123.BackColor = System.Drawing.Color.Transparent;
            this.Label123.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label123.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label123.Location = new System.Drawing.Point(9, 169);
            this.Label123.Name = "Label123";
            this.Label123.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label123.Size = new System.Drawing.Size(96, 16);
            this.Label123.TabIndex = 165;
            this.Label123.Text = "Anmeldename";
            // 
            // txtEMailHinweis_Absender
            // 
            this.txtEMailHinweis_Absender.AcceptsReturn = true;
            this.txtEMailHinweis_Absender.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_Absender.Enabled = false;
            this.txtEMailHinweis_Absender.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_Absender.Location = new System.Drawing.Point(130, 110);
            this.txtEMailHinweis_Absender.MaxLength = 0;
            this.txtEMailHinweis_Absender.Name = "txtEMailHinweis_Absender";
            this.txtEMailHinweis_Absender.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_Absender.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_Absender.TabIndex = 159;
            // 
            // Label122
            // 
            this.Label122.AutoSize = true;
            this.Label122.BackColor = System.Drawing.Color.Transparent;
            this.Label122.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label122.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label122.Location = new System.Drawing.Point(9, 141);
            this.Label122.Name = "Label122";
            this.Label122.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label122.Size = new System.Drawing.Size(89, 16);
            this.Label122.TabIndex = 164;
            this.Label122.Text = "SMTP Server";
            // 
            // txtEMailHinweis_Empfaenger
            // 
            this.txtEMailHinweis_Empfaenger.AcceptsReturn = true;
            this.txtEMailHinweis_Empfaenger.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtEMailHinweis_Empfaenger.Enabled = false;
            this.txtEMailHinweis_Empfaenger.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtEMailHinweis_Empfaenger.Location = new System.Drawing.Point(130, 54);
            this.txtEMailHinweis_Empfaenger.MaxLength = 0;
            this.txtEMailHinweis_Empfaenger.Name = "txtEMailHinweis_Empfaenger";
            this.txtEMailHinweis_Empfaenger.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.txtEMailHinweis_Empfaenger.Size = new System.Drawing.Size(320, 22);
            this.txtEMailHinweis_Empfaenger.TabIndex = 157;
            // 
            // Label121
            // 
            this.Label121.AutoSize = true;
            this.Label121.BackColor = System.Drawing.Color.Transparent;
            this.Label121.Cursor = System.Windows.Forms.Cursors.Default;
            this.Label121.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Label121.Location = new System.Drawing.Point(9, 57);
            this.Label121.Name = "Label121";
            this.Label121.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label121.Size = new System.Drawing.Size(115, 16);
            this.Label121.TabIndex = 163;
            this.Label121.Text = "Empfänger E-Mail";
            // 
            // grpStartCenterHinweis
            // 
            this.grpStartCenterHinweis.Controls.Add(this.radStartCenterHinweis_Modus0);
            this.grpStartCenterHinweis.Controls.Add(this.lblStartCenterHinweis_ListeBenutzer);
            this.grpStartCenterHinweis.Controls.Add(this.btnStartCenterHinweis_ListeBenutzer);
            this.grpStartCenterHinweis.Controls.Add(this.radStartCenterHinweis_Modus4);
            this.grpStartCenterHinweis.Controls.Add(this.radStartCenterHinweis_Modus3);
            this.grpStartCenterHinweis.Controls.Add(this.lbStartCenterHinweis_ListeBenutzer);
            this.grpStartCenterHinweis.Controls.Add(this.radStartCenterHinweis_Modus2);
            this.grpStartCenterHinweis.Controls.Add(this.radStartCenterHinweis_Modus1);
            this.grpStartCenterHinweis.Location = new System.Drawing.Point(12, 12);
            this.grpStartCenterHinweis.Margin = new System.Windows.Forms.Padding(4);
            this.grpStartCenterHinweis.Name = "grpStartCenterHinweis";
            this.grpStartCenterHinweis.Padding = new System.Windows.Forms.Padding(4);
            this.grpStartCenterHinweis.Size = new System.Drawing.Size(731, 160);
            this.grpStartCenterHinweis.TabIndex = 0;
            this.grpStartCenterHinweis.TabStop = false;
            this.grpStartCenterHinweis.Text = "Hinweis im StartCenter";
            // 
            // radStartCenterHinweis_Modus0
            // 
            this.radStartCenterHinweis_Modus0.AutoSize = true;
            this.radStartCenterHinweis_Modus0.Location = new System.Drawing.Point(12, 24);
            this.radStartCenterHinweis_Modus0.Name = "radStartCenterHinweis_Modus0";
            this.radStartCenterHinweis_Modus0.Size = new System.Drawing.Size(125, 20);
            this.radStartCenterHinweis_Modus0.TabIndex = 76;
            this.radStartCenterHinweis_Modus0.Text = "NICHT anzeigen";
            this.radStartCenterHinweis_Modus0.CheckedChanged += new System.EventHandler(this.radHinweisStartCenter_CheckedChanged);
            // 
            // lblStartCenterHinweis_ListeBenutzer
            // 
            this.lblStartCenterHinweis_ListeBenutzer.AutoSize = true;
            this.lblStartCenterHinweis_ListeBenutzer.Location = new System.Drawing.Point(427, 14);
            this.lblStartCenterHinweis_ListeBenutzer.Name = "lblStartCenterHinweis_ListeBenutzer";
            this.lblStartCenterHinweis_ListeBenutzer.Size = new System.Drawing.Size(173, 16);
            this.lblStartCenterHinweis_ListeBenutzer.TabIndex = 94;
            this.lblStartCenterHinweis_ListeBenutzer.Text = "Liste ausgewählte Benutzer:";
            // 
            // btnStartCenterHinweis_ListeBenutzer
            // 
            this.btnStartCenterHinweis_ListeBenutzer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnStartCenterHinweis_ListeBenutzer.Location = new System.Drawing.Point(635, 33);
            this.btnStartCenterHinweis_ListeBenutzer.Margin = new System.Windows.Forms.Padding(4);
            this.btnStartCenterHinweis_ListeBenutzer.Name = "btnStartCenterHinweis_ListeBenutzer";
            this.btnStartCenterHinweis_ListeBenutzer.Size = new System.Drawing.Size(80, 24);
            this.btnStartCenterHinweis_ListeBenutzer.TabIndex = 75;
            this.btnStartCenterHinweis_ListeBenutzer.Text = "Auswahl";
            this.btnStartCenterHinweis_ListeBenutzer.Click += new System.EventHandler(this.btnStartCenterHinweis_ListeBenutzer_Click);
            // 
            // radStartCenterHinweis_Modus4
            // 
            this.radStartCenterHinweis_Modus4.AutoSize = true;
            this.radStartCenterHinweis_Modus4.Location = new System.Drawing.Point(12, 128);
            this.radStartCenterHinweis_Modus4.Name = "radStartCenterHinweis_Modus4";
            this.radStartCenterHinweis_Modus4.Size = new System.Drawing.Size(321, 20);
            this.radStartCenterHinweis_Modus4.TabIndex = 74;
            this.radStartCenterHinweis_Modus4.Text = "bei den ausgewählten Benutzern NICHT anzeigen";
            this.radStartCenterHinweis_Modus4.CheckedChanged += new System.EventHandler(this.radHinweisStartCenter_CheckedChanged);
            // 
            // radStartCenterHinweis_Modus3
            // 
            this.radStartCenterHinweis_Modus3.AutoSize = true;
            this.radStartCenterHinweis_Modus3.Location = new System.Drawing.Point(12, 102);
            this.radStartCenterHinweis_Modus3.Name = "radStartCenterHinweis_Modus3";
            this.radStartCenterHinweis_Modus3.Size = new System.Drawing.Size(310, 20);
            this.radStartCenterHinweis_Modus3.TabIndex = 73;
            this.radStartCenterHinweis_Modus3.Text = "NUR bei den ausgewählten Benutzern anzeigen";
            this.radStartCenterHinweis_Modus3.CheckedChanged += new System.EventHandler(this.radHinweisStartCenter_CheckedChanged);
            // 
            // lbStartCenterHinweis_ListeBenutzer
            // 
            this.lbStartCenterHinweis_ListeBenutzer.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F);
            this.lbStartCenterHinweis_ListeBenutzer.FormattingEnabled = true;
            this.lbStartCenterHinweis_ListeBenutzer.ItemHeight = 16;
            this.lbStartCenterHinweis_ListeBenutzer.Location = new System.Drawing.Point(428, 33);
            this.lbStartCenterHinweis_ListeBenutzer.Name = "lbStartCenterHinweis_ListeBenutzer";
            this.lbStartCenterHinweis_ListeBenutzer.Size = new System.Drawing.Size(200, 116);
            this.lbStartCenterHinweis_ListeBenutzer.TabIndex = 4;
            // 
            // radStartCenterHinweis_Modus2
            // 
            this.radStartCenterHinweis_Modus2.AutoSize = true;
            this.radStartCenterHinweis_Modus2.Location = new System.Drawing.Point(12, 76);
            this.radStartCenterHinweis_Modus2.Name = "radStartCenterHinweis_Modus2";
            this.radStartCenterHinweis_Modus2.Size = new System.Drawing.Size(381, 20);
            this.radStartCenterHinweis_Modus2.TabIndex = 72;
            this.radStartCenterHinweis_Modus2.Text = "NUR bei Benutzern mit Recht für Modul \"HIS::FiBu\" anzeigen";
            this.radStartCenterHinweis_Modus2.CheckedChanged += new System.EventHandler(this.radHinweisStartCenter_CheckedChanged);
            // 
            // radStartCenterHinweis_Modus1
            // 
            this.radStartCenterHinweis_Modus1.AutoSize = true;
            this.radStartCenterHinweis_Modus1.Location = new System.Drawing.Point(12, 50);
            this.radStartCenterHinweis_Modus1.Name = "radStartCenterHinweis_Modus1";
            this.radStartCenterHinweis_Modus1.Size = new System.Drawing.Size(210, 20);
            this.radStartCenterHinweis_Modus1.TabIndex = 71;
            this.radStartCenterHinweis_Modus1.Text = "bei ALLEN Benutzern anzeigen";
            this.radStartCenterHinweis_Modus1.CheckedChanged += new System.EventHandler(this.radHinweisStartCenter_CheckedChanged);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.lblHinweisExportEinstellungen);
            this.tabPage2.Controls.Add(this.groupBox1);
            this.tabPage2.Controls.Add(this.grpKomplettExport);
            this.tabPage2.Location = new System.Drawing.Point(4, 25);
            this.tabPage2.Margin = new System.Windows.Forms.Padding(4);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(4);
            this.tabPage2.Size = new System.Drawing.Size(752, 495);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Export";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // grpKomplettExport
            // 
            this.grpKomplettExport.Controls.Add(this.aI_Label1);
            this.grpKomplettExport.Controls.Add(this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage);
            this.grpKomplettExport.Controls.Add(this.aI_Label2);
            this.grpKomplettExport.Location = new System.Drawing.Point(12, 12);
            this.grpKomplettExport.Name = "grpKomplettExport";
            this.grpKomplettExport.Size = new System.Drawing.Size(732, 93);
            this.grpKomplettExport.TabIndex = 182;
            this.grpKomplettExport.TabStop = false;
            this.grpKomplettExport.Text = "KOMPLETT-Export";
            // 
            // aI_Label1
            // 
            this.aI_Label1.Location = new System.Drawing.Point(14, 61);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(544, 22);
            this.aI_Label1.TabIndex = 182;
            this.aI_Label1.Text = "*) eAs / Kassen mit Außerbetriebnahmedatum bis 30.06.2025 werden NICHT gemeldet.";
            // 
            // nudKomplettExport_AusserbetriebnahmeAS_MaxTage
            // 
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Enabled = false;
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Location = new System.Drawing.Point(502, 22);
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Maximum = new decimal(new int[] { 365, 0, 0, 0 });
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Name = "nudKomplettExport_AusserbetriebnahmeAS_MaxTage";
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Size = new System.Drawing.Size(56, 22);
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.TabIndex = 181;
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage.Value = new decimal(new int[] { 30, 0, 0, 0 });
            // 
            // aI_Label2
            // 
            this.aI_Label2.Location = new System.Drawing.Point(12, 24);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new System.Drawing.Size(710, 20);
            this.aI_Label2.TabIndex = 181;
            this.aI_Label2.Text = "eAs / Kasse mit Außerbetriebnahmedatum exportieren, wenn Datum nicht älter als                       Tage *)";
            this.aI_Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            appearance1.TextHAlignAsString = "Center";
            appearance1.TextVAlignAsString = "Middle";
            this.btnAbbruch.Appearance = appearance1;
            this.btnAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(12, 539);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(100, 44);
            this.btnAbbruch.TabIndex = 179;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(672, 539);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(100, 44);
            this.btnOK.TabIndex = 180;
            this.btnOK.Text = "Übernehmen\r\n+ OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN);
            this.groupBox1.Location = new System.Drawing.Point(12, 121);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(732, 93);
            this.groupBox1.TabIndex = 183;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "DELTA-Export";
            // 
            // chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN
            // 
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.Enabled = false;
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.Location = new System.Drawing.Point(12, 24);
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.Name = "chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN";
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.Size = new System.Drawing.Size(710, 63);
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.TabIndex = 183;
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.Text = "Bei Abmeldung einer Kasse die TSE-Daten aus der letzten Meldung verwenden, wenn keine aktuellen TSE-Daten vorliegen. Dies ist z.B. der Fall, wenn das TSE-Modul an der Kasse bereits deaktiviert wurde.";
            this.chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // lblHinweisExportEinstellungen
            // 
            this.lblHinweisExportEinstellungen.AutoSize = true;
            this.lblHinweisExportEinstellungen.Location = new System.Drawing.Point(9, 229);
            this.lblHinweisExportEinstellungen.Name = "lblHinweisExportEinstellungen";
            this.lblHinweisExportEinstellungen.Size = new System.Drawing.Size(45, 16);
            this.lblHinweisExportEinstellungen.TabIndex = 184;
            this.lblHinweisExportEinstellungen.Text = "label1";
            // 
            // frmELSTER_Einstellungen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 593);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.tabControl1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "frmELSTER_Einstellungen";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "ELSTER-Export Einstellungen";
            this.Load += new System.EventHandler(this.frmELSTER_Einstellungen_Load);
            this.tabControl1.ResumeLayout(false);
            this.tpBenachrichtigungen.ResumeLayout(false);
            this.grpEMailHinweis.ResumeLayout(false);
            this.grpEMailHinweis.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudEMailHinweis_SendenStatusTage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudEMailHinweis_SMTPPort)).EndInit();
            this.grpStartCenterHinweis.ResumeLayout(false);
            this.grpStartCenterHinweis.PerformLayout();
            this.tabPage2.ResumeLayout(false);
            this.tabPage2.PerformLayout();
            this.grpKomplettExport.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.nudKomplettExport_AusserbetriebnahmeAS_MaxTage)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tpBenachrichtigungen;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.GroupBox grpStartCenterHinweis;
        private System.Windows.Forms.GroupBox grpEMailHinweis;
        private System.Windows.Forms.ListBox lbStartCenterHinweis_ListeBenutzer;
        internal HISForm.AI_RadioButton radStartCenterHinweis_Modus4;
        internal HISForm.AI_RadioButton radStartCenterHinweis_Modus3;
        internal HISForm.AI_RadioButton radStartCenterHinweis_Modus2;
        internal HISForm.AI_RadioButton radStartCenterHinweis_Modus1;
        private HISForm.AI_Button btnStartCenterHinweis_ListeBenutzer;
        internal HISForm.AI_RadioButton radStartCenterHinweis_Modus0;
        internal HISForm.AI_Label lblStartCenterHinweis_ListeBenutzer;
        private System.Windows.Forms.Label Label43;
        internal System.Windows.Forms.Button btnEMailHinweis_Test;
        private System.Windows.Forms.TextBox txtEMailHinweis_Kopie;
        private System.Windows.Forms.Label Label126;
        private System.Windows.Forms.TextBox txtEMailHinweis_SMTPServer;
        private System.Windows.Forms.Label Label125;
        private System.Windows.Forms.TextBox txtEMailHinweis_Passwort;
        private System.Windows.Forms.Label Label124;
        private System.Windows.Forms.TextBox txtEMailHinweis_Anmeldename;
        private System.Windows.Forms.Label Label123;
        private System.Windows.Forms.TextBox txtEMailHinweis_Absender;
        private System.Windows.Forms.Label Label122;
        private System.Windows.Forms.TextBox txtEMailHinweis_Empfaenger;
        private System.Windows.Forms.Label Label121;
        internal HISForm.AI_CheckBox chkEMailHinweis_SMTPSSL;
        internal HISForm.AI_CheckBox chkEMailHinweis_SendenJN;
        internal HISForm.AI_Button btnAbbruch;
        private System.Windows.Forms.NumericUpDown nudEMailHinweis_SMTPPort;
        private System.Windows.Forms.NumericUpDown nudEMailHinweis_SendenStatusTage;
        private System.Windows.Forms.NumericUpDown nudKomplettExport_AusserbetriebnahmeAS_MaxTage;
        private System.Windows.Forms.GroupBox grpKomplettExport;
        internal HISForm.AI_Label aI_Label2;
        internal HISForm.AI_Label aI_Label1;
        internal HISForm.AI_Label aI_Label3;
        private HISForm.AI_Button btnOK;
        private System.Windows.Forms.GroupBox groupBox1;
        internal HISForm.AI_CheckBox chkDeltaExport_AusserbetriebnahmeAS_FallbackTSEDatenJN;
        private System.Windows.Forms.Label lblHinweisExportEinstellungen;
    }
}
