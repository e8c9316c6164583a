namespace HisGui.MobileApp
{
    partial class frmMobileApp_Einstellungen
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

        #region Vom Windows Form-Designer generierter Code

        private void InitializeComponent()
        {
            this.TabControl1 = new System.Windows.Forms.TabControl();
            this.tpAppEinstellungen = new System.Windows.Forms.TabPage();
            this.gbEinstellungen_AppId = new System.Windows.Forms.GroupBox();
            this.btnPasswortAnzeige_AppId = new HISForm.AI_Button();
            this.btnQRCode_AppId = new HISForm.AI_Button();
            this.aI_Label13 = new HISForm.AI_Label();
            this.btnLizenzFreigabe_AppId = new HISForm.AI_Button();
            this.txtUmsatzFilialgruppe_AppId = new System.Windows.Forms.TextBox();
            this.aI_Label7 = new HISForm.AI_Label();
            this.cbUmsatzFilialanzeige_AppId = new System.Windows.Forms.ComboBox();
            this.txtArtikelFilialgruppe_AppId = new System.Windows.Forms.TextBox();
            this.aI_Label6 = new HISForm.AI_Label();
            this.cbArtikelFilialanzeige_AppId = new System.Windows.Forms.ComboBox();
            this.chkArtikelEinstellungenGlobal_AppId = new HISForm.AI_CheckBox();
            this.txtDevice_AppId = new System.Windows.Forms.TextBox();
            this.aI_Label4 = new HISForm.AI_Label();
            this.txtUser_AppId = new System.Windows.Forms.TextBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.txtNotiz_AppId = new System.Windows.Forms.TextBox();
            this.txtPassword_AppId = new System.Windows.Forms.TextBox();
            this.AI_Label10 = new HISForm.AI_Label();
            this.chkUmsatzEinstellungenGlobal_AppId = new HISForm.AI_CheckBox();
            this.btnEinstellungenSpeichern_AppId = new HISForm.AI_Button();
            this.lblMandant = new HISForm.AI_Label();
            this.cbAppId = new System.Windows.Forms.ComboBox();
            this.gbEinstellungen_Global = new System.Windows.Forms.GroupBox();
            this.chkArtikelVerwandtschaftenMitBild = new HISForm.AI_CheckBox();
            this.aI_Label20 = new HISForm.AI_Label();
            this.aI_Label19 = new HISForm.AI_Label();
            this.aI_Label18 = new HISForm.AI_Label();
            this.aI_Label17 = new HISForm.AI_Label();
            this.cbArtikelVerwandtschaftenModellfamilie = new System.Windows.Forms.ComboBox();
            this.aI_Label16 = new HISForm.AI_Label();
            this.cbArtikelFilialName = new System.Windows.Forms.ComboBox();
            this.aI_Label15 = new HISForm.AI_Label();
            this.cbUmsatzFilialName = new System.Windows.Forms.ComboBox();
            this.aI_Label14 = new HISForm.AI_Label();
            this.aI_Label12 = new HISForm.AI_Label();
            this.aI_Label9 = new HISForm.AI_Label();
            this.txtArtikelFilialgruppe = new System.Windows.Forms.TextBox();
            this.aI_Label5 = new HISForm.AI_Label();
            this.cbArtikelFilialanzeige = new System.Windows.Forms.ComboBox();
            this.txtUmsatzFilialgruppe = new System.Windows.Forms.TextBox();
            this.aI_Label3 = new HISForm.AI_Label();
            this.cbUmsatzFilialanzeige = new System.Windows.Forms.ComboBox();
            this.chkUmsatzVergleichszeitraumHIS = new HISForm.AI_CheckBox();
            this.btnEinstellungenSpeichern = new HISForm.AI_Button();
            this.tpBildimport = new System.Windows.Forms.TabPage();
            this.gbEinstellungen_Import = new System.Windows.Forms.GroupBox();
            this.btnBildimport_EinstellungenBearbeiten = new HISForm.AI_Button();
            this.Label34 = new HISForm.AI_Label();
            this.radBildimport_Modus_2 = new HISForm.AI_RadioButton();
            this.radBildimport_Modus_1 = new HISForm.AI_RadioButton();
            this.radBildimport_Modus_0 = new HISForm.AI_RadioButton();
            this.btnBildimport_Bildpool = new HISForm.AI_Button();
            this.txtBildimport_Bildpool = new System.Windows.Forms.TextBox();
            this.AI_Label11 = new HISForm.AI_Label();
            this.tpLizenzEinstellungen = new System.Windows.Forms.TabPage();
            this.btnLizenz_EinstellungenBearbeiten = new HISForm.AI_Button();
            this.AI_Label2 = new HISForm.AI_Label();
            this.txtLizenz_KundenNr = new System.Windows.Forms.TextBox();
            this.nudLizenz_Anzahl = new System.Windows.Forms.NumericUpDown();
            this.AI_Label8 = new HISForm.AI_Label();
            this.btnEnde = new HISForm.AI_Button();
            this.lblSchritt = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.TabControl1.SuspendLayout();
            this.tpAppEinstellungen.SuspendLayout();
            this.gbEinstellungen_AppId.SuspendLayout();
            this.gbEinstellungen_Global.SuspendLayout();
            this.tpBildimport.SuspendLayout();
            this.gbEinstellungen_Import.SuspendLayout();
            this.tpLizenzEinstellungen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLizenz_Anzahl)).BeginInit();
            this.SuspendLayout();
            // 
            // TabControl1
            // 
            this.TabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TabControl1.Controls.Add(this.tpAppEinstellungen);
            this.TabControl1.Controls.Add(this.tpBildimport);
            this.TabControl1.Controls.Add(this.tpLizenzEinstellungen);
            this.TabControl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.TabControl1.Location = new System.Drawing.Point(12, 12);
            this.TabControl1.Name = "TabControl1";
            this.TabControl1.SelectedIndex = 0;
            this.TabControl1.Size = new System.Drawing.Size(538, 629);
            this.TabControl1.TabIndex = 138;
            // 
            // tpAppEinstellungen
            // 
            this.tpAppEinstellungen.BackColor = System.Drawing.SystemColors.Control;
            this.tpAppEinstellungen.Controls.Add(this.gbEinstellungen_AppId);
            this.tpAppEinstellungen.Controls.Add(this.gbEinstellungen_Global);
            this.tpAppEinstellungen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tpAppEinstellungen.Location = new System.Drawing.Point(4, 25);
            this.tpAppEinstellungen.Name = "tpAppEinstellungen";
            this.tpAppEinstellungen.Padding = new System.Windows.Forms.Padding(3);
            this.tpAppEinstellungen.Size = new System.Drawing.Size(530, 600);
            this.tpAppEinstellungen.TabIndex = 0;
            this.tpAppEinstellungen.Text = "App-Einstellungen";
            // 
            // gbEinstellungen_AppId
            // 
            this.gbEinstellungen_AppId.Controls.Add(this.btnPasswortAnzeige_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.btnQRCode_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.aI_Label13);
            this.gbEinstellungen_AppId.Controls.Add(this.btnLizenzFreigabe_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.txtUmsatzFilialgruppe_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.aI_Label7);
            this.gbEinstellungen_AppId.Controls.Add(this.cbUmsatzFilialanzeige_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.txtArtikelFilialgruppe_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.aI_Label6);
            this.gbEinstellungen_AppId.Controls.Add(this.cbArtikelFilialanzeige_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.chkArtikelEinstellungenGlobal_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.txtDevice_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.aI_Label4);
            this.gbEinstellungen_AppId.Controls.Add(this.txtUser_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.aI_Label1);
            this.gbEinstellungen_AppId.Controls.Add(this.txtNotiz_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.txtPassword_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.AI_Label10);
            this.gbEinstellungen_AppId.Controls.Add(this.chkUmsatzEinstellungenGlobal_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.btnEinstellungenSpeichern_AppId);
            this.gbEinstellungen_AppId.Controls.Add(this.lblMandant);
            this.gbEinstellungen_AppId.Controls.Add(this.cbAppId);
            this.gbEinstellungen_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.gbEinstellungen_AppId.Location = new System.Drawing.Point(10, 299);
            this.gbEinstellungen_AppId.Name = "gbEinstellungen_AppId";
            this.gbEinstellungen_AppId.Size = new System.Drawing.Size(507, 288);
            this.gbEinstellungen_AppId.TabIndex = 119;
            this.gbEinstellungen_AppId.TabStop = false;
            this.gbEinstellungen_AppId.Text = "App-spezifische Einstellungen|121, 4, 11";
            // 
            // btnPasswortAnzeige_AppId
            // 
            this.btnPasswortAnzeige_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnPasswortAnzeige_AppId.Location = new System.Drawing.Point(378, 190);
            this.btnPasswortAnzeige_AppId.Name = "btnPasswortAnzeige_AppId";
            this.btnPasswortAnzeige_AppId.Size = new System.Drawing.Size(123, 27);
            this.btnPasswortAnzeige_AppId.TabIndex = 153;
            this.btnPasswortAnzeige_AppId.TabStop = false;
            this.btnPasswortAnzeige_AppId.Text = "Passwort anzeigen";
            this.btnPasswortAnzeige_AppId.Click += new System.EventHandler(this.btnPasswortAnzeige_AppId_Click);
            // 
            // btnQRCode_AppId
            // 
            this.btnQRCode_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnQRCode_AppId.Location = new System.Drawing.Point(12, 248);
            this.btnQRCode_AppId.Name = "btnQRCode_AppId";
            this.btnQRCode_AppId.Size = new System.Drawing.Size(160, 27);
            this.btnQRCode_AppId.TabIndex = 152;
            this.btnQRCode_AppId.TabStop = false;
            this.btnQRCode_AppId.Text = "QR-Code generieren";
            this.btnQRCode_AppId.Click += new System.EventHandler(this.btnQRCode_AppId_Click);
            // 
            // aI_Label13
            // 
            this.aI_Label13.AutoSize = true;
            this.aI_Label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label13.Location = new System.Drawing.Point(447, 40);
            this.aI_Label13.Name = "aI_Label13";
            this.aI_Label13.Size = new System.Drawing.Size(51, 32);
            this.aI_Label13.TabIndex = 140;
            this.aI_Label13.Text = "Filial-\r\ngruppe";
            this.aI_Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnLizenzFreigabe_AppId
            // 
            this.btnLizenzFreigabe_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnLizenzFreigabe_AppId.Location = new System.Drawing.Point(378, 218);
            this.btnLizenzFreigabe_AppId.Name = "btnLizenzFreigabe_AppId";
            this.btnLizenzFreigabe_AppId.Size = new System.Drawing.Size(123, 27);
            this.btnLizenzFreigabe_AppId.TabIndex = 151;
            this.btnLizenzFreigabe_AppId.TabStop = false;
            this.btnLizenzFreigabe_AppId.Text = "Lizenz freigeben";
            this.btnLizenzFreigabe_AppId.Click += new System.EventHandler(this.btnLizenzFreigabe_AppId_Click);
            // 
            // txtUmsatzFilialgruppe_AppId
            // 
            this.txtUmsatzFilialgruppe_AppId.Enabled = false;
            this.txtUmsatzFilialgruppe_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtUmsatzFilialgruppe_AppId.Location = new System.Drawing.Point(447, 78);
            this.txtUmsatzFilialgruppe_AppId.Name = "txtUmsatzFilialgruppe_AppId";
            this.txtUmsatzFilialgruppe_AppId.Size = new System.Drawing.Size(50, 22);
            this.txtUmsatzFilialgruppe_AppId.TabIndex = 149;
            // 
            // aI_Label7
            // 
            this.aI_Label7.AutoSize = true;
            this.aI_Label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label7.Location = new System.Drawing.Point(9, 81);
            this.aI_Label7.Name = "aI_Label7";
            this.aI_Label7.Size = new System.Drawing.Size(53, 16);
            this.aI_Label7.TabIndex = 148;
            this.aI_Label7.Text = "Umsatz";
            this.aI_Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbUmsatzFilialanzeige_AppId
            // 
            this.cbUmsatzFilialanzeige_AppId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbUmsatzFilialanzeige_AppId.Enabled = false;
            this.cbUmsatzFilialanzeige_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbUmsatzFilialanzeige_AppId.FormattingEnabled = true;
            this.cbUmsatzFilialanzeige_AppId.Items.AddRange(new object[] {
            "0 - ALLE Filialen",
            "1 - Einschränkung über Whitelist (NUR Filialen aus Filialgruppe anzeigen)",
            "2 - Einschränkung über Blacklistlist (Filialen aus Filialgruppe NICHT anzeigen)"});
            this.cbUmsatzFilialanzeige_AppId.Location = new System.Drawing.Point(69, 78);
            this.cbUmsatzFilialanzeige_AppId.Name = "cbUmsatzFilialanzeige_AppId";
            this.cbUmsatzFilialanzeige_AppId.Size = new System.Drawing.Size(371, 24);
            this.cbUmsatzFilialanzeige_AppId.TabIndex = 147;
            this.cbUmsatzFilialanzeige_AppId.SelectedIndexChanged += new System.EventHandler(this.cbUmsatzFilialanzeige_AppId_SelectedIndexChanged);
            // 
            // txtArtikelFilialgruppe_AppId
            // 
            this.txtArtikelFilialgruppe_AppId.Enabled = false;
            this.txtArtikelFilialgruppe_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtArtikelFilialgruppe_AppId.Location = new System.Drawing.Point(447, 134);
            this.txtArtikelFilialgruppe_AppId.Name = "txtArtikelFilialgruppe_AppId";
            this.txtArtikelFilialgruppe_AppId.Size = new System.Drawing.Size(50, 22);
            this.txtArtikelFilialgruppe_AppId.TabIndex = 145;
            // 
            // aI_Label6
            // 
            this.aI_Label6.AutoSize = true;
            this.aI_Label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label6.Location = new System.Drawing.Point(9, 137);
            this.aI_Label6.Name = "aI_Label6";
            this.aI_Label6.Size = new System.Drawing.Size(45, 16);
            this.aI_Label6.TabIndex = 144;
            this.aI_Label6.Text = "Artikel";
            this.aI_Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbArtikelFilialanzeige_AppId
            // 
            this.cbArtikelFilialanzeige_AppId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbArtikelFilialanzeige_AppId.Enabled = false;
            this.cbArtikelFilialanzeige_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbArtikelFilialanzeige_AppId.FormattingEnabled = true;
            this.cbArtikelFilialanzeige_AppId.Items.AddRange(new object[] {
            "0 - ALLE Filialen",
            "1 - Einschränkung über Whitelist (NUR Filialen aus Filialgruppe anzeigen)",
            "2 - Einschränkung über Blacklistlist (Filialen aus Filialgruppe NICHT anzeigen)"});
            this.cbArtikelFilialanzeige_AppId.Location = new System.Drawing.Point(69, 134);
            this.cbArtikelFilialanzeige_AppId.Name = "cbArtikelFilialanzeige_AppId";
            this.cbArtikelFilialanzeige_AppId.Size = new System.Drawing.Size(371, 24);
            this.cbArtikelFilialanzeige_AppId.TabIndex = 143;
            this.cbArtikelFilialanzeige_AppId.SelectedIndexChanged += new System.EventHandler(this.cbArtikelFilialanzeige_AppId_SelectedIndexChanged);
            // 
            // chkArtikelEinstellungenGlobal_AppId
            // 
            this.chkArtikelEinstellungenGlobal_AppId.Checked = true;
            this.chkArtikelEinstellungenGlobal_AppId.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkArtikelEinstellungenGlobal_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkArtikelEinstellungenGlobal_AppId.Location = new System.Drawing.Point(13, 108);
            this.chkArtikelEinstellungenGlobal_AppId.Name = "chkArtikelEinstellungenGlobal_AppId";
            this.chkArtikelEinstellungenGlobal_AppId.Size = new System.Drawing.Size(397, 20);
            this.chkArtikelEinstellungenGlobal_AppId.TabIndex = 142;
            this.chkArtikelEinstellungenGlobal_AppId.Text = "Globale Einstellungen für die Artikel-Anzeige nutzen";
            this.chkArtikelEinstellungenGlobal_AppId.CheckedChanged += new System.EventHandler(this.chkArtikelEinstellungenGlobal_AppId_CheckedChanged);
            // 
            // txtDevice_AppId
            // 
            this.txtDevice_AppId.Enabled = false;
            this.txtDevice_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDevice_AppId.Location = new System.Drawing.Point(118, 220);
            this.txtDevice_AppId.MaxLength = 20;
            this.txtDevice_AppId.Name = "txtDevice_AppId";
            this.txtDevice_AppId.Size = new System.Drawing.Size(254, 22);
            this.txtDevice_AppId.TabIndex = 141;
            // 
            // aI_Label4
            // 
            this.aI_Label4.AutoSize = true;
            this.aI_Label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label4.Location = new System.Drawing.Point(9, 223);
            this.aI_Label4.Name = "aI_Label4";
            this.aI_Label4.Size = new System.Drawing.Size(66, 16);
            this.aI_Label4.TabIndex = 140;
            this.aI_Label4.Text = "Geräte-ID";
            this.aI_Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtUser_AppId
            // 
            this.txtUser_AppId.Enabled = false;
            this.txtUser_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtUser_AppId.Location = new System.Drawing.Point(118, 164);
            this.txtUser_AppId.MaxLength = 20;
            this.txtUser_AppId.Name = "txtUser_AppId";
            this.txtUser_AppId.Size = new System.Drawing.Size(254, 22);
            this.txtUser_AppId.TabIndex = 139;
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label1.Location = new System.Drawing.Point(9, 167);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(60, 16);
            this.aI_Label1.TabIndex = 138;
            this.aI_Label1.Text = "Benutzer";
            this.aI_Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtNotiz_AppId
            // 
            this.txtNotiz_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtNotiz_AppId.Location = new System.Drawing.Point(197, 21);
            this.txtNotiz_AppId.Name = "txtNotiz_AppId";
            this.txtNotiz_AppId.Size = new System.Drawing.Size(243, 22);
            this.txtNotiz_AppId.TabIndex = 137;
            // 
            // txtPassword_AppId
            // 
            this.txtPassword_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtPassword_AppId.Location = new System.Drawing.Point(118, 192);
            this.txtPassword_AppId.MaxLength = 20;
            this.txtPassword_AppId.Name = "txtPassword_AppId";
            this.txtPassword_AppId.PasswordChar = '*';
            this.txtPassword_AppId.Size = new System.Drawing.Size(254, 22);
            this.txtPassword_AppId.TabIndex = 136;
            // 
            // AI_Label10
            // 
            this.AI_Label10.AutoSize = true;
            this.AI_Label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_Label10.Location = new System.Drawing.Point(9, 195);
            this.AI_Label10.Name = "AI_Label10";
            this.AI_Label10.Size = new System.Drawing.Size(120, 16);
            this.AI_Label10.TabIndex = 135;
            this.AI_Label10.Text = "Passwort|121, 4, 10";
            this.AI_Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkUmsatzEinstellungenGlobal_AppId
            // 
            this.chkUmsatzEinstellungenGlobal_AppId.Checked = true;
            this.chkUmsatzEinstellungenGlobal_AppId.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkUmsatzEinstellungenGlobal_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkUmsatzEinstellungenGlobal_AppId.Location = new System.Drawing.Point(12, 51);
            this.chkUmsatzEinstellungenGlobal_AppId.Name = "chkUmsatzEinstellungenGlobal_AppId";
            this.chkUmsatzEinstellungenGlobal_AppId.Size = new System.Drawing.Size(397, 20);
            this.chkUmsatzEinstellungenGlobal_AppId.TabIndex = 105;
            this.chkUmsatzEinstellungenGlobal_AppId.Text = "Globale Einstellungen für die Umsatz-Anzeige nutzen";
            this.chkUmsatzEinstellungenGlobal_AppId.CheckedChanged += new System.EventHandler(this.chkUmsatzEinstellungenGlobal_AppId_CheckedChanged);
            // 
            // btnEinstellungenSpeichern_AppId
            // 
            this.btnEinstellungenSpeichern_AppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEinstellungenSpeichern_AppId.Location = new System.Drawing.Point(341, 251);
            this.btnEinstellungenSpeichern_AppId.Name = "btnEinstellungenSpeichern_AppId";
            this.btnEinstellungenSpeichern_AppId.Size = new System.Drawing.Size(160, 27);
            this.btnEinstellungenSpeichern_AppId.TabIndex = 104;
            this.btnEinstellungenSpeichern_AppId.TabStop = false;
            this.btnEinstellungenSpeichern_AppId.Text = "Einstellungen speichern|121, 4, 15";
            this.btnEinstellungenSpeichern_AppId.Click += new System.EventHandler(this.btnEinstellungenSpeichern_AppId_Click);
            // 
            // lblMandant
            // 
            this.lblMandant.AutoSize = true;
            this.lblMandant.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMandant.Location = new System.Drawing.Point(10, 24);
            this.lblMandant.Name = "lblMandant";
            this.lblMandant.Size = new System.Drawing.Size(107, 16);
            this.lblMandant.TabIndex = 89;
            this.lblMandant.Text = "App-ID|121, 4, 12";
            this.lblMandant.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbAppId
            // 
            this.cbAppId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbAppId.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbAppId.FormattingEnabled = true;
            this.cbAppId.Location = new System.Drawing.Point(118, 21);
            this.cbAppId.Name = "cbAppId";
            this.cbAppId.Size = new System.Drawing.Size(73, 24);
            this.cbAppId.TabIndex = 88;
            this.cbAppId.SelectedIndexChanged += new System.EventHandler(this.cbAppId_SelectedIndexChanged);
            // 
            // gbEinstellungen_Global
            // 
            this.gbEinstellungen_Global.Controls.Add(this.chkArtikelVerwandtschaftenMitBild);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label20);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label19);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label18);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label17);
            this.gbEinstellungen_Global.Controls.Add(this.cbArtikelVerwandtschaftenModellfamilie);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label16);
            this.gbEinstellungen_Global.Controls.Add(this.cbArtikelFilialName);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label15);
            this.gbEinstellungen_Global.Controls.Add(this.cbUmsatzFilialName);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label14);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label12);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label9);
            this.gbEinstellungen_Global.Controls.Add(this.txtArtikelFilialgruppe);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label5);
            this.gbEinstellungen_Global.Controls.Add(this.cbArtikelFilialanzeige);
            this.gbEinstellungen_Global.Controls.Add(this.txtUmsatzFilialgruppe);
            this.gbEinstellungen_Global.Controls.Add(this.aI_Label3);
            this.gbEinstellungen_Global.Controls.Add(this.cbUmsatzFilialanzeige);
            this.gbEinstellungen_Global.Controls.Add(this.chkUmsatzVergleichszeitraumHIS);
            this.gbEinstellungen_Global.Controls.Add(this.btnEinstellungenSpeichern);
            this.gbEinstellungen_Global.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.gbEinstellungen_Global.Location = new System.Drawing.Point(10, 10);
            this.gbEinstellungen_Global.Name = "gbEinstellungen_Global";
            this.gbEinstellungen_Global.Size = new System.Drawing.Size(507, 283);
            this.gbEinstellungen_Global.TabIndex = 118;
            this.gbEinstellungen_Global.TabStop = false;
            this.gbEinstellungen_Global.Text = "Globale Einstellungen|121, 4, 5";
            // 
            // chkArtikelVerwandtschaftenMitBild
            // 
            this.chkArtikelVerwandtschaftenMitBild.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkArtikelVerwandtschaftenMitBild.Location = new System.Drawing.Point(69, 213);
            this.chkArtikelVerwandtschaftenMitBild.Name = "chkArtikelVerwandtschaftenMitBild";
            this.chkArtikelVerwandtschaftenMitBild.Size = new System.Drawing.Size(397, 20);
            this.chkArtikelVerwandtschaftenMitBild.TabIndex = 150;
            this.chkArtikelVerwandtschaftenMitBild.Text = "Bild  für \"Verwandte Artikel\" anzeigen *)";
            // 
            // aI_Label20
            // 
            this.aI_Label20.AutoSize = true;
            this.aI_Label20.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label20.Location = new System.Drawing.Point(9, 244);
            this.aI_Label20.Name = "aI_Label20";
            this.aI_Label20.Size = new System.Drawing.Size(278, 16);
            this.aI_Label20.TabIndex = 149;
            this.aI_Label20.Text = "*) NUR für Pelleno Retail Mobile App Version 2";
            this.aI_Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label19
            // 
            this.aI_Label19.AutoSize = true;
            this.aI_Label19.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label19.Location = new System.Drawing.Point(447, 186);
            this.aI_Label19.Name = "aI_Label19";
            this.aI_Label19.Size = new System.Drawing.Size(17, 16);
            this.aI_Label19.TabIndex = 148;
            this.aI_Label19.Text = "*)";
            this.aI_Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label18
            // 
            this.aI_Label18.AutoSize = true;
            this.aI_Label18.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label18.Location = new System.Drawing.Point(447, 156);
            this.aI_Label18.Name = "aI_Label18";
            this.aI_Label18.Size = new System.Drawing.Size(17, 16);
            this.aI_Label18.TabIndex = 147;
            this.aI_Label18.Text = "*)";
            this.aI_Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label17
            // 
            this.aI_Label17.AutoSize = true;
            this.aI_Label17.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label17.Location = new System.Drawing.Point(447, 96);
            this.aI_Label17.Name = "aI_Label17";
            this.aI_Label17.Size = new System.Drawing.Size(17, 16);
            this.aI_Label17.TabIndex = 146;
            this.aI_Label17.Text = "*)";
            this.aI_Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbArtikelVerwandtschaftenModellfamilie
            // 
            this.cbArtikelVerwandtschaftenModellfamilie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbArtikelVerwandtschaftenModellfamilie.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbArtikelVerwandtschaftenModellfamilie.FormattingEnabled = true;
            this.cbArtikelVerwandtschaftenModellfamilie.Items.AddRange(new object[] {
            "0 - Artikel der Modellfamilie NICHT anzeigen",
            "1 - Artikel der Modellfamilie mit Bestand anzeigen",
            "2 - Artikel der Modellfamilie mit Einsatz anzeigen"});
            this.cbArtikelVerwandtschaftenModellfamilie.Location = new System.Drawing.Point(183, 183);
            this.cbArtikelVerwandtschaftenModellfamilie.Name = "cbArtikelVerwandtschaftenModellfamilie";
            this.cbArtikelVerwandtschaftenModellfamilie.Size = new System.Drawing.Size(257, 24);
            this.cbArtikelVerwandtschaftenModellfamilie.TabIndex = 145;
            // 
            // aI_Label16
            // 
            this.aI_Label16.AutoSize = true;
            this.aI_Label16.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label16.Location = new System.Drawing.Point(66, 186);
            this.aI_Label16.Name = "aI_Label16";
            this.aI_Label16.Size = new System.Drawing.Size(88, 16);
            this.aI_Label16.TabIndex = 144;
            this.aI_Label16.Text = "Modellfamilie";
            this.aI_Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbArtikelFilialName
            // 
            this.cbArtikelFilialName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbArtikelFilialName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbArtikelFilialName.FormattingEnabled = true;
            this.cbArtikelFilialName.Items.AddRange(new object[] {
            "0 - \"Fil\" + FilialNr",
            "1 - Name Kurz",
            "2 - FilialNr + Name Kurz",
            "3 - Name 1",
            "4 - FilialNr + Name 1",
            "5 - Name 1 + Name 2"});
            this.cbArtikelFilialName.Location = new System.Drawing.Point(183, 153);
            this.cbArtikelFilialName.Name = "cbArtikelFilialName";
            this.cbArtikelFilialName.Size = new System.Drawing.Size(257, 24);
            this.cbArtikelFilialName.TabIndex = 143;
            // 
            // aI_Label15
            // 
            this.aI_Label15.AutoSize = true;
            this.aI_Label15.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label15.Location = new System.Drawing.Point(66, 156);
            this.aI_Label15.Name = "aI_Label15";
            this.aI_Label15.Size = new System.Drawing.Size(115, 16);
            this.aI_Label15.TabIndex = 142;
            this.aI_Label15.Text = "Anzeige Fil-Name";
            this.aI_Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbUmsatzFilialName
            // 
            this.cbUmsatzFilialName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbUmsatzFilialName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbUmsatzFilialName.FormattingEnabled = true;
            this.cbUmsatzFilialName.Items.AddRange(new object[] {
            "0 - \"Fil\" + FilialNr",
            "1 - Name Kurz",
            "2 - FilialNr + Name Kurz",
            "3 - Name 1",
            "4 - FilialNr + Name 1",
            "5 - Name 1 + Name 2"});
            this.cbUmsatzFilialName.Location = new System.Drawing.Point(183, 93);
            this.cbUmsatzFilialName.Name = "cbUmsatzFilialName";
            this.cbUmsatzFilialName.Size = new System.Drawing.Size(257, 24);
            this.cbUmsatzFilialName.TabIndex = 141;
            // 
            // aI_Label14
            // 
            this.aI_Label14.AutoSize = true;
            this.aI_Label14.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label14.Location = new System.Drawing.Point(66, 96);
            this.aI_Label14.Name = "aI_Label14";
            this.aI_Label14.Size = new System.Drawing.Size(115, 16);
            this.aI_Label14.TabIndex = 140;
            this.aI_Label14.Text = "Anzeige Fil-Name";
            this.aI_Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label12
            // 
            this.aI_Label12.AutoSize = true;
            this.aI_Label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label12.Location = new System.Drawing.Point(447, 28);
            this.aI_Label12.Name = "aI_Label12";
            this.aI_Label12.Size = new System.Drawing.Size(51, 32);
            this.aI_Label12.TabIndex = 139;
            this.aI_Label12.Text = "Filial-\r\ngruppe";
            this.aI_Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // aI_Label9
            // 
            this.aI_Label9.AutoSize = true;
            this.aI_Label9.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label9.Location = new System.Drawing.Point(68, 44);
            this.aI_Label9.Name = "aI_Label9";
            this.aI_Label9.Size = new System.Drawing.Size(84, 16);
            this.aI_Label9.TabIndex = 139;
            this.aI_Label9.Text = "Filialanzeige";
            this.aI_Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtArtikelFilialgruppe
            // 
            this.txtArtikelFilialgruppe.Enabled = false;
            this.txtArtikelFilialgruppe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtArtikelFilialgruppe.Location = new System.Drawing.Point(445, 123);
            this.txtArtikelFilialgruppe.Name = "txtArtikelFilialgruppe";
            this.txtArtikelFilialgruppe.Size = new System.Drawing.Size(50, 22);
            this.txtArtikelFilialgruppe.TabIndex = 138;
            // 
            // aI_Label5
            // 
            this.aI_Label5.AutoSize = true;
            this.aI_Label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label5.Location = new System.Drawing.Point(9, 126);
            this.aI_Label5.Name = "aI_Label5";
            this.aI_Label5.Size = new System.Drawing.Size(45, 16);
            this.aI_Label5.TabIndex = 137;
            this.aI_Label5.Text = "Artikel";
            this.aI_Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbArtikelFilialanzeige
            // 
            this.cbArtikelFilialanzeige.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbArtikelFilialanzeige.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbArtikelFilialanzeige.FormattingEnabled = true;
            this.cbArtikelFilialanzeige.Items.AddRange(new object[] {
            "0 - ALLE Filialen",
            "1 - Einschränkung über Whitelist (NUR Filialen aus Filialgruppe anzeigen)",
            "2 - Einschränkung über Blacklistlist (Filialen aus Filialgruppe NICHT anzeigen)"});
            this.cbArtikelFilialanzeige.Location = new System.Drawing.Point(70, 123);
            this.cbArtikelFilialanzeige.Name = "cbArtikelFilialanzeige";
            this.cbArtikelFilialanzeige.Size = new System.Drawing.Size(371, 24);
            this.cbArtikelFilialanzeige.TabIndex = 136;
            this.cbArtikelFilialanzeige.SelectedIndexChanged += new System.EventHandler(this.cbArtikelFilialanzeige_SelectedIndexChanged);
            // 
            // txtUmsatzFilialgruppe
            // 
            this.txtUmsatzFilialgruppe.Enabled = false;
            this.txtUmsatzFilialgruppe.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtUmsatzFilialgruppe.Location = new System.Drawing.Point(447, 63);
            this.txtUmsatzFilialgruppe.Name = "txtUmsatzFilialgruppe";
            this.txtUmsatzFilialgruppe.Size = new System.Drawing.Size(50, 22);
            this.txtUmsatzFilialgruppe.TabIndex = 134;
            // 
            // aI_Label3
            // 
            this.aI_Label3.AutoSize = true;
            this.aI_Label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label3.Location = new System.Drawing.Point(9, 66);
            this.aI_Label3.Name = "aI_Label3";
            this.aI_Label3.Size = new System.Drawing.Size(53, 16);
            this.aI_Label3.TabIndex = 131;
            this.aI_Label3.Text = "Umsatz";
            this.aI_Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbUmsatzFilialanzeige
            // 
            this.cbUmsatzFilialanzeige.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbUmsatzFilialanzeige.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbUmsatzFilialanzeige.FormattingEnabled = true;
            this.cbUmsatzFilialanzeige.Items.AddRange(new object[] {
            "0 - ALLE Filialen",
            "1 - Einschränkung über Whitelist (NUR Filialen aus Filialgruppe anzeigen)",
            "2 - Einschränkung über Blacklistlist (Filialen aus Filialgruppe NICHT anzeigen)"});
            this.cbUmsatzFilialanzeige.Location = new System.Drawing.Point(69, 63);
            this.cbUmsatzFilialanzeige.Name = "cbUmsatzFilialanzeige";
            this.cbUmsatzFilialanzeige.Size = new System.Drawing.Size(371, 24);
            this.cbUmsatzFilialanzeige.TabIndex = 130;
            this.cbUmsatzFilialanzeige.SelectedIndexChanged += new System.EventHandler(this.cbUmsatzFilialanzeige_SelectedIndexChanged);
            // 
            // chkUmsatzVergleichszeitraumHIS
            // 
            this.chkUmsatzVergleichszeitraumHIS.Checked = true;
            this.chkUmsatzVergleichszeitraumHIS.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkUmsatzVergleichszeitraumHIS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkUmsatzVergleichszeitraumHIS.Location = new System.Drawing.Point(12, 21);
            this.chkUmsatzVergleichszeitraumHIS.Name = "chkUmsatzVergleichszeitraumHIS";
            this.chkUmsatzVergleichszeitraumHIS.Size = new System.Drawing.Size(397, 20);
            this.chkUmsatzVergleichszeitraumHIS.TabIndex = 129;
            this.chkUmsatzVergleichszeitraumHIS.Text = "Vergleichszeitraum HIS-Konform|121, 4, 37";
            // 
            // btnEinstellungenSpeichern
            // 
            this.btnEinstellungenSpeichern.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEinstellungenSpeichern.Location = new System.Drawing.Point(335, 239);
            this.btnEinstellungenSpeichern.Name = "btnEinstellungenSpeichern";
            this.btnEinstellungenSpeichern.Size = new System.Drawing.Size(160, 27);
            this.btnEinstellungenSpeichern.TabIndex = 128;
            this.btnEinstellungenSpeichern.TabStop = false;
            this.btnEinstellungenSpeichern.Text = "Einstellungen speichern|121, 4, 15";
            this.btnEinstellungenSpeichern.Click += new System.EventHandler(this.btnEinstellungenSpeichern_Click);
            // 
            // tpBildimport
            // 
            this.tpBildimport.BackColor = System.Drawing.SystemColors.Control;
            this.tpBildimport.Controls.Add(this.gbEinstellungen_Import);
            this.tpBildimport.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tpBildimport.Location = new System.Drawing.Point(4, 25);
            this.tpBildimport.Name = "tpBildimport";
            this.tpBildimport.Padding = new System.Windows.Forms.Padding(3);
            this.tpBildimport.Size = new System.Drawing.Size(530, 600);
            this.tpBildimport.TabIndex = 1;
            this.tpBildimport.Text = "Bildimport|121, 4, 3";
            // 
            // gbEinstellungen_Import
            // 
            this.gbEinstellungen_Import.Controls.Add(this.btnBildimport_EinstellungenBearbeiten);
            this.gbEinstellungen_Import.Controls.Add(this.Label34);
            this.gbEinstellungen_Import.Controls.Add(this.radBildimport_Modus_2);
            this.gbEinstellungen_Import.Controls.Add(this.radBildimport_Modus_1);
            this.gbEinstellungen_Import.Controls.Add(this.radBildimport_Modus_0);
            this.gbEinstellungen_Import.Controls.Add(this.btnBildimport_Bildpool);
            this.gbEinstellungen_Import.Controls.Add(this.txtBildimport_Bildpool);
            this.gbEinstellungen_Import.Controls.Add(this.AI_Label11);
            this.gbEinstellungen_Import.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.gbEinstellungen_Import.Location = new System.Drawing.Point(19, 12);
            this.gbEinstellungen_Import.Name = "gbEinstellungen_Import";
            this.gbEinstellungen_Import.Size = new System.Drawing.Size(492, 192);
            this.gbEinstellungen_Import.TabIndex = 140;
            this.gbEinstellungen_Import.TabStop = false;
            // 
            // btnBildimport_EinstellungenBearbeiten
            // 
            this.btnBildimport_EinstellungenBearbeiten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBildimport_EinstellungenBearbeiten.Location = new System.Drawing.Point(318, 138);
            this.btnBildimport_EinstellungenBearbeiten.Name = "btnBildimport_EinstellungenBearbeiten";
            this.btnBildimport_EinstellungenBearbeiten.Size = new System.Drawing.Size(168, 27);
            this.btnBildimport_EinstellungenBearbeiten.TabIndex = 134;
            this.btnBildimport_EinstellungenBearbeiten.TabStop = false;
            this.btnBildimport_EinstellungenBearbeiten.Text = "Einstellungen bearbeiten|121, 4, 16";
            this.btnBildimport_EinstellungenBearbeiten.Click += new System.EventHandler(this.btnBildimport_EinstellungenBearbeiten_Click);
            // 
            // Label34
            // 
            this.Label34.AutoSize = true;
            this.Label34.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label34.Location = new System.Drawing.Point(10, 52);
            this.Label34.Name = "Label34";
            this.Label34.Size = new System.Drawing.Size(295, 16);
            this.Label34.TabIndex = 133;
            this.Label34.Text = "Verhalten bei vorhandenem Artikelbild:|121, 4, 19";
            this.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // radBildimport_Modus_2
            // 
            this.radBildimport_Modus_2.AutoSize = true;
            this.radBildimport_Modus_2.Enabled = false;
            this.radBildimport_Modus_2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radBildimport_Modus_2.Location = new System.Drawing.Point(27, 112);
            this.radBildimport_Modus_2.Name = "radBildimport_Modus_2";
            this.radBildimport_Modus_2.Size = new System.Drawing.Size(419, 20);
            this.radBildimport_Modus_2.TabIndex = 132;
            this.radBildimport_Modus_2.Text = "Vorhandenes Bild NICHT ersetzen, Bild von App NICHT speichern";
            // 
            // radBildimport_Modus_1
            // 
            this.radBildimport_Modus_1.AutoSize = true;
            this.radBildimport_Modus_1.Enabled = false;
            this.radBildimport_Modus_1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radBildimport_Modus_1.Location = new System.Drawing.Point(27, 92);
            this.radBildimport_Modus_1.Name = "radBildimport_Modus_1";
            this.radBildimport_Modus_1.Size = new System.Drawing.Size(498, 20);
            this.radBildimport_Modus_1.TabIndex = 131;
            this.radBildimport_Modus_1.Text = "Vorhandenes Bild NICHT ersetzen, Bild von App in Bildpool speichern|121, 4, 21";
            // 
            // radBildimport_Modus_0
            // 
            this.radBildimport_Modus_0.AutoSize = true;
            this.radBildimport_Modus_0.Enabled = false;
            this.radBildimport_Modus_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radBildimport_Modus_0.Location = new System.Drawing.Point(27, 72);
            this.radBildimport_Modus_0.Name = "radBildimport_Modus_0";
            this.radBildimport_Modus_0.Size = new System.Drawing.Size(381, 20);
            this.radBildimport_Modus_0.TabIndex = 130;
            this.radBildimport_Modus_0.Text = "Vorhandenes Bild durch Bild von App ERSETZEN|121, 4, 20";
            // 
            // btnBildimport_Bildpool
            // 
            this.btnBildimport_Bildpool.Enabled = false;
            this.btnBildimport_Bildpool.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBildimport_Bildpool.Location = new System.Drawing.Point(453, 18);
            this.btnBildimport_Bildpool.Name = "btnBildimport_Bildpool";
            this.btnBildimport_Bildpool.Size = new System.Drawing.Size(33, 23);
            this.btnBildimport_Bildpool.TabIndex = 127;
            this.btnBildimport_Bildpool.TabStop = false;
            this.btnBildimport_Bildpool.Text = "...";
            this.btnBildimport_Bildpool.Click += new System.EventHandler(this.btnBildimport_Bildpool_Click);
            // 
            // txtBildimport_Bildpool
            // 
            this.txtBildimport_Bildpool.Enabled = false;
            this.txtBildimport_Bildpool.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtBildimport_Bildpool.Location = new System.Drawing.Point(117, 19);
            this.txtBildimport_Bildpool.Name = "txtBildimport_Bildpool";
            this.txtBildimport_Bildpool.Size = new System.Drawing.Size(330, 22);
            this.txtBildimport_Bildpool.TabIndex = 126;
            // 
            // AI_Label11
            // 
            this.AI_Label11.AutoSize = true;
            this.AI_Label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_Label11.Location = new System.Drawing.Point(10, 22);
            this.AI_Label11.Name = "AI_Label11";
            this.AI_Label11.Size = new System.Drawing.Size(168, 16);
            this.AI_Label11.TabIndex = 125;
            this.AI_Label11.Text = "Pfad für Bild-Pool|121, 4, 18";
            this.AI_Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tpLizenzEinstellungen
            // 
            this.tpLizenzEinstellungen.BackColor = System.Drawing.SystemColors.Control;
            this.tpLizenzEinstellungen.Controls.Add(this.btnLizenz_EinstellungenBearbeiten);
            this.tpLizenzEinstellungen.Controls.Add(this.AI_Label2);
            this.tpLizenzEinstellungen.Controls.Add(this.txtLizenz_KundenNr);
            this.tpLizenzEinstellungen.Controls.Add(this.nudLizenz_Anzahl);
            this.tpLizenzEinstellungen.Controls.Add(this.AI_Label8);
            this.tpLizenzEinstellungen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tpLizenzEinstellungen.Location = new System.Drawing.Point(4, 25);
            this.tpLizenzEinstellungen.Name = "tpLizenzEinstellungen";
            this.tpLizenzEinstellungen.Size = new System.Drawing.Size(530, 600);
            this.tpLizenzEinstellungen.TabIndex = 2;
            this.tpLizenzEinstellungen.Text = "Lizenz-Einstellungen|121, 4, 4";
            // 
            // btnLizenz_EinstellungenBearbeiten
            // 
            this.btnLizenz_EinstellungenBearbeiten.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnLizenz_EinstellungenBearbeiten.Location = new System.Drawing.Point(335, 12);
            this.btnLizenz_EinstellungenBearbeiten.Name = "btnLizenz_EinstellungenBearbeiten";
            this.btnLizenz_EinstellungenBearbeiten.Size = new System.Drawing.Size(168, 27);
            this.btnLizenz_EinstellungenBearbeiten.TabIndex = 119;
            this.btnLizenz_EinstellungenBearbeiten.TabStop = false;
            this.btnLizenz_EinstellungenBearbeiten.Text = "Einstellungen bearbeiten|121, 4, 16";
            this.btnLizenz_EinstellungenBearbeiten.Click += new System.EventHandler(this.btnLizenz_EinstellungenBearbeiten_Click);
            // 
            // AI_Label2
            // 
            this.AI_Label2.AutoSize = true;
            this.AI_Label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_Label2.Location = new System.Drawing.Point(15, 17);
            this.AI_Label2.Name = "AI_Label2";
            this.AI_Label2.Size = new System.Drawing.Size(121, 16);
            this.AI_Label2.TabIndex = 118;
            this.AI_Label2.Text = "AI-KundenKennung";
            this.AI_Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.AI_Label2.Visible = false;
            // 
            // txtLizenz_KundenNr
            // 
            this.txtLizenz_KundenNr.Enabled = false;
            this.txtLizenz_KundenNr.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtLizenz_KundenNr.Location = new System.Drawing.Point(179, 14);
            this.txtLizenz_KundenNr.MaxLength = 6;
            this.txtLizenz_KundenNr.Name = "txtLizenz_KundenNr";
            this.txtLizenz_KundenNr.Size = new System.Drawing.Size(94, 22);
            this.txtLizenz_KundenNr.TabIndex = 116;
            this.txtLizenz_KundenNr.Visible = false;
            // 
            // nudLizenz_Anzahl
            // 
            this.nudLizenz_Anzahl.Enabled = false;
            this.nudLizenz_Anzahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.nudLizenz_Anzahl.Location = new System.Drawing.Point(179, 42);
            this.nudLizenz_Anzahl.Name = "nudLizenz_Anzahl";
            this.nudLizenz_Anzahl.Size = new System.Drawing.Size(62, 22);
            this.nudLizenz_Anzahl.TabIndex = 117;
            this.nudLizenz_Anzahl.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // AI_Label8
            // 
            this.AI_Label8.AutoSize = true;
            this.AI_Label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_Label8.Location = new System.Drawing.Point(15, 44);
            this.AI_Label8.Name = "AI_Label8";
            this.AI_Label8.Size = new System.Drawing.Size(207, 16);
            this.AI_Label8.TabIndex = 115;
            this.AI_Label8.Text = "Anzahl lizensierter Apps|121, 4, 23";
            this.AI_Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnEnde
            // 
            this.btnEnde.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEnde.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEnde.Location = new System.Drawing.Point(471, 645);
            this.btnEnde.Name = "btnEnde";
            this.btnEnde.Size = new System.Drawing.Size(75, 27);
            this.btnEnde.TabIndex = 139;
            this.btnEnde.Text = "Ende";
            this.btnEnde.Click += new System.EventHandler(this.btnEnde_Click);
            // 
            // lblSchritt
            // 
            this.lblSchritt.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblSchritt.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSchritt.Location = new System.Drawing.Point(17, 645);
            this.lblSchritt.Name = "lblSchritt";
            this.lblSchritt.Size = new System.Drawing.Size(449, 17);
            this.lblSchritt.TabIndex = 141;
            // 
            // lblStatus
            // 
            this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblStatus.Location = new System.Drawing.Point(17, 662);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(449, 16);
            this.lblStatus.TabIndex = 140;
            // 
            // frmMobileApp_Einstellungen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(560, 681);
            this.ControlBox = false;
            this.Controls.Add(this.lblSchritt);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.btnEnde);
            this.Controls.Add(this.TabControl1);
            this.MaximumSize = new System.Drawing.Size(576, 720);
            this.MinimumSize = new System.Drawing.Size(488, 720);
            this.Name = "frmMobileApp_Einstellungen";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "Pelleno Retail Mobile - Einstellungen";
            this.Load += new System.EventHandler(this.frmMobileApp_Einstellungen_Load);
            this.TabControl1.ResumeLayout(false);
            this.tpAppEinstellungen.ResumeLayout(false);
            this.gbEinstellungen_AppId.ResumeLayout(false);
            this.gbEinstellungen_AppId.PerformLayout();
            this.gbEinstellungen_Global.ResumeLayout(false);
            this.gbEinstellungen_Global.PerformLayout();
            this.tpBildimport.ResumeLayout(false);
            this.gbEinstellungen_Import.ResumeLayout(false);
            this.gbEinstellungen_Import.PerformLayout();
            this.tpLizenzEinstellungen.ResumeLayout(false);
            this.tpLizenzEinstellungen.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudLizenz_Anzahl)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.TabControl TabControl1;
        internal System.Windows.Forms.TabPage tpAppEinstellungen;
        internal System.Windows.Forms.GroupBox gbEinstellungen_AppId;
        internal System.Windows.Forms.TextBox txtNotiz_AppId;
        internal System.Windows.Forms.TextBox txtPassword_AppId;
        internal HISForm.AI_Label AI_Label10;
        internal HISForm.AI_CheckBox chkUmsatzEinstellungenGlobal_AppId;
        private HISForm.AI_Button btnEinstellungenSpeichern_AppId;
        internal HISForm.AI_Label lblMandant;
        private System.Windows.Forms.ComboBox cbAppId;
        internal System.Windows.Forms.GroupBox gbEinstellungen_Global;
        internal HISForm.AI_CheckBox chkUmsatzVergleichszeitraumHIS;
        private HISForm.AI_Button btnEinstellungenSpeichern;
        internal System.Windows.Forms.TabPage tpBildimport;
        internal System.Windows.Forms.GroupBox gbEinstellungen_Import;
        private HISForm.AI_Button btnBildimport_EinstellungenBearbeiten;
        internal HISForm.AI_Label Label34;
        internal HISForm.AI_RadioButton radBildimport_Modus_2;
        internal HISForm.AI_RadioButton radBildimport_Modus_1;
        internal HISForm.AI_RadioButton radBildimport_Modus_0;
        private HISForm.AI_Button btnBildimport_Bildpool;
        internal System.Windows.Forms.TextBox txtBildimport_Bildpool;
        internal HISForm.AI_Label AI_Label11;
        internal System.Windows.Forms.TabPage tpLizenzEinstellungen;
        private HISForm.AI_Button btnLizenz_EinstellungenBearbeiten;
        internal HISForm.AI_Label AI_Label2;
        internal System.Windows.Forms.TextBox txtLizenz_KundenNr;
        internal System.Windows.Forms.NumericUpDown nudLizenz_Anzahl;
        internal HISForm.AI_Label AI_Label8;
        private HISForm.AI_Button btnEnde;
        internal System.Windows.Forms.Label lblSchritt;
        internal System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.ComboBox cbUmsatzFilialanzeige;
        internal HISForm.AI_Label aI_Label3;
        internal System.Windows.Forms.TextBox txtUmsatzFilialgruppe;
        internal System.Windows.Forms.TextBox txtArtikelFilialgruppe;
        internal HISForm.AI_Label aI_Label5;
        private System.Windows.Forms.ComboBox cbArtikelFilialanzeige;
        internal System.Windows.Forms.TextBox txtDevice_AppId;
        internal HISForm.AI_Label aI_Label4;
        internal System.Windows.Forms.TextBox txtUser_AppId;
        internal HISForm.AI_Label aI_Label1;
        internal System.Windows.Forms.TextBox txtArtikelFilialgruppe_AppId;
        internal HISForm.AI_Label aI_Label6;
        private System.Windows.Forms.ComboBox cbArtikelFilialanzeige_AppId;
        internal HISForm.AI_CheckBox chkArtikelEinstellungenGlobal_AppId;
        internal System.Windows.Forms.TextBox txtUmsatzFilialgruppe_AppId;
        internal HISForm.AI_Label aI_Label7;
        private System.Windows.Forms.ComboBox cbUmsatzFilialanzeige_AppId;
        private HISForm.AI_Button btnLizenzFreigabe_AppId;
        internal HISForm.AI_Label aI_Label12;
        internal HISForm.AI_Label aI_Label9;
        internal HISForm.AI_Label aI_Label13;
        private HISForm.AI_Button btnQRCode_AppId;
        private HISForm.AI_Button btnPasswortAnzeige_AppId;
        private System.Windows.Forms.ComboBox cbUmsatzFilialName;
        internal HISForm.AI_Label aI_Label14;
        private System.Windows.Forms.ComboBox cbArtikelVerwandtschaftenModellfamilie;
        internal HISForm.AI_Label aI_Label16;
        private System.Windows.Forms.ComboBox cbArtikelFilialName;
        internal HISForm.AI_Label aI_Label15;
        internal HISForm.AI_Label aI_Label17;
        internal HISForm.AI_Label aI_Label19;
        internal HISForm.AI_Label aI_Label18;
        internal HISForm.AI_Label aI_Label20;
        internal HISForm.AI_CheckBox chkArtikelVerwandtschaftenMitBild;
    }
}
