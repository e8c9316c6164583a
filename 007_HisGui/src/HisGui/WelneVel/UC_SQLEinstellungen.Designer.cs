namespace HisGui.WelneVel
{
    partial class UC_SQLEinstellungen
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
            this.aI_Button1 = new HISForm.AI_Button();
            this.aI_Port = new System.Windows.Forms.TextBox();
            this.aI_ServerTyp = new System.Windows.Forms.ComboBox();
            this.aI_Label09 = new HISForm.AI_Label();
            this.aI_PWD2 = new System.Windows.Forms.TextBox();
            this.aI_PWD1 = new System.Windows.Forms.TextBox();
            this.aI_User = new System.Windows.Forms.TextBox();
            this.aI_Database = new System.Windows.Forms.TextBox();
            this.aI_ServerName = new System.Windows.Forms.TextBox();
            this.aI_CheckTrusted = new HISForm.AI_CheckBox();
            this.aI_Label08 = new HISForm.AI_Label();
            this.aI_Label07 = new HISForm.AI_Label();
            this.aI_Label06 = new HISForm.AI_Label();
            this.aI_Label05 = new HISForm.AI_Label();
            this.aI_Label04 = new HISForm.AI_Label();
            this.aI_Label03 = new HISForm.AI_Label();
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.aI_Label02 = new HISForm.AI_Label();
            this.AI_ServerBezeichnung = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // aI_Button1
            // 
            this.aI_Button1.AutoSize = true;
            this.aI_Button1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Button1.Location = new System.Drawing.Point(24, 32);
            this.aI_Button1.Name = "aI_Button1";
            this.aI_Button1.Size = new System.Drawing.Size(149, 27);
            this.aI_Button1.TabIndex = 13;
            this.aI_Button1.Text = "Neuen Server anlegen";
            this.aI_Button1.Click += new System.EventHandler(this.aI_Button1_Click);
            // 
            // aI_Port
            // 
            this.aI_Port.Enabled = false;
            this.aI_Port.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Port.Location = new System.Drawing.Point(168, 232);
            this.aI_Port.Name = "aI_Port";
            this.aI_Port.Size = new System.Drawing.Size(72, 22);
            this.aI_Port.TabIndex = 30;
            this.aI_Port.TextChanged += new System.EventHandler(this.aI_Port_TextChanged);
            // 
            // aI_ServerTyp
            // 
            this.aI_ServerTyp.Enabled = false;
            this.aI_ServerTyp.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_ServerTyp.FormattingEnabled = true;
            this.aI_ServerTyp.Items.AddRange(new object[] {
            "UNBEKANNT",
            "SQLServer",
            "MariaDB"});
            this.aI_ServerTyp.Location = new System.Drawing.Point(168, 112);
            this.aI_ServerTyp.Name = "aI_ServerTyp";
            this.aI_ServerTyp.Size = new System.Drawing.Size(192, 24);
            this.aI_ServerTyp.TabIndex = 29;
            this.aI_ServerTyp.SelectedIndexChanged += new System.EventHandler(this.aI_ServerTyp_SelectedIndexChanged);
            // 
            // aI_Label09
            // 
            this.aI_Label09.AutoSize = true;
            this.aI_Label09.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label09.Location = new System.Drawing.Point(24, 336);
            this.aI_Label09.Name = "aI_Label09";
            this.aI_Label09.Size = new System.Drawing.Size(138, 16);
            this.aI_Label09.TabIndex = 28;
            this.aI_Label09.Text = "Kennwort wiederholen";
            // 
            // aI_PWD2
            // 
            this.aI_PWD2.Enabled = false;
            this.aI_PWD2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_PWD2.Location = new System.Drawing.Point(168, 336);
            this.aI_PWD2.Name = "aI_PWD2";
            this.aI_PWD2.PasswordChar = '*';
            this.aI_PWD2.Size = new System.Drawing.Size(192, 22);
            this.aI_PWD2.TabIndex = 27;
            // 
            // aI_PWD1
            // 
            this.aI_PWD1.Enabled = false;
            this.aI_PWD1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_PWD1.Location = new System.Drawing.Point(168, 304);
            this.aI_PWD1.Name = "aI_PWD1";
            this.aI_PWD1.PasswordChar = '*';
            this.aI_PWD1.Size = new System.Drawing.Size(192, 22);
            this.aI_PWD1.TabIndex = 26;
            // 
            // aI_User
            // 
            this.aI_User.Enabled = false;
            this.aI_User.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_User.Location = new System.Drawing.Point(168, 264);
            this.aI_User.Name = "aI_User";
            this.aI_User.Size = new System.Drawing.Size(192, 22);
            this.aI_User.TabIndex = 25;
            this.aI_User.TextChanged += new System.EventHandler(this.aI_User_TextChanged);
            // 
            // aI_Database
            // 
            this.aI_Database.Enabled = false;
            this.aI_Database.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Database.Location = new System.Drawing.Point(168, 200);
            this.aI_Database.Name = "aI_Database";
            this.aI_Database.Size = new System.Drawing.Size(192, 22);
            this.aI_Database.TabIndex = 24;
            this.aI_Database.TextChanged += new System.EventHandler(this.aI_Database_TextChanged);
            // 
            // aI_ServerName
            // 
            this.aI_ServerName.Enabled = false;
            this.aI_ServerName.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_ServerName.Location = new System.Drawing.Point(168, 168);
            this.aI_ServerName.Name = "aI_ServerName";
            this.aI_ServerName.Size = new System.Drawing.Size(192, 22);
            this.aI_ServerName.TabIndex = 23;
            this.aI_ServerName.TextChanged += new System.EventHandler(this.aI_ServerName_TextChanged);
            // 
            // aI_CheckTrusted
            // 
            this.aI_CheckTrusted.AutoSize = true;
            this.aI_CheckTrusted.Enabled = false;
            this.aI_CheckTrusted.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_CheckTrusted.Location = new System.Drawing.Point(168, 142);
            this.aI_CheckTrusted.Name = "aI_CheckTrusted";
            this.aI_CheckTrusted.Size = new System.Drawing.Size(103, 20);
            this.aI_CheckTrusted.TabIndex = 22;
            this.aI_CheckTrusted.Text = "trusted Login";
            this.aI_CheckTrusted.UseVisualStyleBackColor = true;
            this.aI_CheckTrusted.CheckedChanged += new System.EventHandler(this.aI_CheckTrusted_CheckedChanged);
            // 
            // aI_Label08
            // 
            this.aI_Label08.AutoSize = true;
            this.aI_Label08.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label08.Location = new System.Drawing.Point(24, 304);
            this.aI_Label08.Name = "aI_Label08";
            this.aI_Label08.Size = new System.Drawing.Size(62, 16);
            this.aI_Label08.TabIndex = 19;
            this.aI_Label08.Text = "Kennwort";
            // 
            // aI_Label07
            // 
            this.aI_Label07.AutoSize = true;
            this.aI_Label07.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label07.Location = new System.Drawing.Point(24, 272);
            this.aI_Label07.Name = "aI_Label07";
            this.aI_Label07.Size = new System.Drawing.Size(60, 16);
            this.aI_Label07.TabIndex = 18;
            this.aI_Label07.Text = "Benutzer";
            // 
            // aI_Label06
            // 
            this.aI_Label06.AutoSize = true;
            this.aI_Label06.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label06.Location = new System.Drawing.Point(24, 240);
            this.aI_Label06.Name = "aI_Label06";
            this.aI_Label06.Size = new System.Drawing.Size(32, 16);
            this.aI_Label06.TabIndex = 17;
            this.aI_Label06.Text = "Port";
            // 
            // aI_Label05
            // 
            this.aI_Label05.AutoSize = true;
            this.aI_Label05.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label05.Location = new System.Drawing.Point(24, 208);
            this.aI_Label05.Name = "aI_Label05";
            this.aI_Label05.Size = new System.Drawing.Size(74, 16);
            this.aI_Label05.TabIndex = 16;
            this.aI_Label05.Text = "Datenbank";
            // 
            // aI_Label04
            // 
            this.aI_Label04.AutoSize = true;
            this.aI_Label04.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label04.Location = new System.Drawing.Point(24, 176);
            this.aI_Label04.Name = "aI_Label04";
            this.aI_Label04.Size = new System.Drawing.Size(64, 16);
            this.aI_Label04.TabIndex = 15;
            this.aI_Label04.Text = "Server/IP";
            // 
            // aI_Label03
            // 
            this.aI_Label03.AutoSize = true;
            this.aI_Label03.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label03.Location = new System.Drawing.Point(24, 120);
            this.aI_Label03.Name = "aI_Label03";
            this.aI_Label03.Size = new System.Drawing.Size(72, 16);
            this.aI_Label03.TabIndex = 20;
            this.aI_Label03.Text = "ServerTyp";
            // 
            // treeView1
            // 
            this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeView1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.treeView1.Location = new System.Drawing.Point(3, 18);
            this.treeView1.Name = "treeView1";
            this.treeView1.Size = new System.Drawing.Size(146, 371);
            this.treeView1.TabIndex = 31;
            this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
            // 
            // aI_Label02
            // 
            this.aI_Label02.AutoSize = true;
            this.aI_Label02.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label02.Location = new System.Drawing.Point(24, 88);
            this.aI_Label02.Name = "aI_Label02";
            this.aI_Label02.Size = new System.Drawing.Size(85, 16);
            this.aI_Label02.TabIndex = 32;
            this.aI_Label02.Text = "ServerName";
            // 
            // AI_ServerBezeichnung
            // 
            this.AI_ServerBezeichnung.Enabled = false;
            this.AI_ServerBezeichnung.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_ServerBezeichnung.Location = new System.Drawing.Point(168, 80);
            this.AI_ServerBezeichnung.Name = "AI_ServerBezeichnung";
            this.AI_ServerBezeichnung.Size = new System.Drawing.Size(192, 22);
            this.AI_ServerBezeichnung.TabIndex = 33;
            this.AI_ServerBezeichnung.TextChanged += new System.EventHandler(this.AI_ServerBezeichnung_TextChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.treeView1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Left;
            this.groupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(152, 392);
            this.groupBox1.TabIndex = 34;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Datenbankserver";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.AI_ServerBezeichnung);
            this.groupBox2.Controls.Add(this.aI_Label02);
            this.groupBox2.Controls.Add(this.aI_Port);
            this.groupBox2.Controls.Add(this.aI_ServerTyp);
            this.groupBox2.Controls.Add(this.aI_Label09);
            this.groupBox2.Controls.Add(this.aI_PWD2);
            this.groupBox2.Controls.Add(this.aI_PWD1);
            this.groupBox2.Controls.Add(this.aI_User);
            this.groupBox2.Controls.Add(this.aI_Database);
            this.groupBox2.Controls.Add(this.aI_ServerName);
            this.groupBox2.Controls.Add(this.aI_CheckTrusted);
            this.groupBox2.Controls.Add(this.aI_Label08);
            this.groupBox2.Controls.Add(this.aI_Label07);
            this.groupBox2.Controls.Add(this.aI_Label06);
            this.groupBox2.Controls.Add(this.aI_Label05);
            this.groupBox2.Controls.Add(this.aI_Label04);
            this.groupBox2.Controls.Add(this.aI_Label03);
            this.groupBox2.Controls.Add(this.aI_Button1);
            this.groupBox2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox2.Location = new System.Drawing.Point(152, 0);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(445, 392);
            this.groupBox2.TabIndex = 35;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Eigenschaften";
            // 
            // UC_SQLEinstellungen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "UC_SQLEinstellungen";
            this.Size = new System.Drawing.Size(597, 392);
            this.Load += new System.EventHandler(this.UC_SQLEinstellungen_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.ResumeLayout(false);
        }

        private HISForm.AI_Button aI_Button1;
        private System.Windows.Forms.TextBox aI_Port;
        private System.Windows.Forms.ComboBox aI_ServerTyp;
        private HISForm.AI_Label aI_Label09;
        private System.Windows.Forms.TextBox aI_PWD2;
        private System.Windows.Forms.TextBox aI_PWD1;
        private System.Windows.Forms.TextBox aI_User;
        private System.Windows.Forms.TextBox aI_Database;
        private System.Windows.Forms.TextBox aI_ServerName;
        private HISForm.AI_CheckBox aI_CheckTrusted;
        private HISForm.AI_Label aI_Label08;
        private HISForm.AI_Label aI_Label07;
        private HISForm.AI_Label aI_Label06;
        private HISForm.AI_Label aI_Label05;
        private HISForm.AI_Label aI_Label04;
        private HISForm.AI_Label aI_Label03;
        private System.Windows.Forms.TreeView treeView1;
        private HISForm.AI_Label aI_Label02;
        private System.Windows.Forms.TextBox AI_ServerBezeichnung;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox groupBox2;
    }
}
