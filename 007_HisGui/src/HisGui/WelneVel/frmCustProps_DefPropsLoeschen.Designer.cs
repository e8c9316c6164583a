namespace HisGui.WelneVel
{
	partial class frmCustProps_DefPropsLoeschen
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.grpDEFPROPS = new System.Windows.Forms.GroupBox();
			this.chkDEFPR2WG = new HISForm.AI_CheckBox();
			this.chkHATTRI2CUST = new HISForm.AI_CheckBox();
			this.chkARTCUST = new HISForm.AI_CheckBox();
			this.chkDEFPROPS = new HISForm.AI_CheckBox();
			this.btnAbbruch = new HISForm.AI_Button();
			this.btnOK = new HISForm.AI_Button();
			this.lblID = new HISForm.AI_Label();
			this.lblName = new HISForm.AI_Label();
			this.lblARTCUST = new HISForm.AI_Label();
			this.lblHATTRI2CUST = new HISForm.AI_Label();
			this.lblDEFPR2WG = new HISForm.AI_Label();
			this.grpDEFPROPS.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpDEFPROPS
			// 
			this.grpDEFPROPS.Controls.Add(this.lblDEFPR2WG);
			this.grpDEFPROPS.Controls.Add(this.lblHATTRI2CUST);
			this.grpDEFPROPS.Controls.Add(this.lblARTCUST);
			this.grpDEFPROPS.Controls.Add(this.chkDEFPR2WG);
			this.grpDEFPROPS.Controls.Add(this.chkHATTRI2CUST);
			this.grpDEFPROPS.Controls.Add(this.chkARTCUST);
			this.grpDEFPROPS.Controls.Add(this.chkDEFPROPS);
			this.grpDEFPROPS.Location = new System.Drawing.Point(12, 32);
			this.grpDEFPROPS.Name = "grpDEFPROPS";
			this.grpDEFPROPS.Size = new System.Drawing.Size(420, 193);
			this.grpDEFPROPS.TabIndex = 79;
			this.grpDEFPROPS.TabStop = false;
			// 
			// chkDEFPR2WG
			// 
			this.chkDEFPR2WG.AutoSize = true;
			this.chkDEFPR2WG.Checked = true;
			this.chkDEFPR2WG.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkDEFPR2WG.Enabled = false;
			this.chkDEFPR2WG.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.chkDEFPR2WG.Location = new System.Drawing.Point(35, 138);
			this.chkDEFPR2WG.Name = "chkDEFPR2WG";
			this.chkDEFPR2WG.Size = new System.Drawing.Size(103, 20);
			this.chkDEFPR2WG.TabIndex = 66;
			this.chkDEFPR2WG.Text = "DEFPR2WG";
			this.chkDEFPR2WG.UseVisualStyleBackColor = true;
			// 
			// chkHATTRI2CUST
			// 
			this.chkHATTRI2CUST.AutoSize = true;
			this.chkHATTRI2CUST.Checked = true;
			this.chkHATTRI2CUST.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkHATTRI2CUST.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.chkHATTRI2CUST.Location = new System.Drawing.Point(16, 66);
			this.chkHATTRI2CUST.Name = "chkHATTRI2CUST";
			this.chkHATTRI2CUST.Size = new System.Drawing.Size(44, 20);
			this.chkHATTRI2CUST.TabIndex = 65;
			this.chkHATTRI2CUST.Text = "{0}";
			this.chkHATTRI2CUST.UseVisualStyleBackColor = true;
			// 
			// chkARTCUST
			// 
			this.chkARTCUST.AutoSize = true;
			this.chkARTCUST.Checked = true;
			this.chkARTCUST.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkARTCUST.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.chkARTCUST.Location = new System.Drawing.Point(16, 20);
			this.chkARTCUST.Name = "chkARTCUST";
			this.chkARTCUST.Size = new System.Drawing.Size(44, 20);
			this.chkARTCUST.TabIndex = 64;
			this.chkARTCUST.Text = "{0}";
			this.chkARTCUST.UseVisualStyleBackColor = true;
			// 
			// chkDEFPROPS
			// 
			this.chkDEFPROPS.AutoSize = true;
			this.chkDEFPROPS.Checked = true;
			this.chkDEFPROPS.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkDEFPROPS.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.chkDEFPROPS.Location = new System.Drawing.Point(16, 112);
			this.chkDEFPROPS.Name = "chkDEFPROPS";
			this.chkDEFPROPS.Size = new System.Drawing.Size(243, 20);
			this.chkDEFPROPS.TabIndex = 63;
			this.chkDEFPROPS.Text = "DEFPROPS (Definition des Attributs)";
			this.chkDEFPROPS.UseVisualStyleBackColor = true;
			this.chkDEFPROPS.CheckedChanged += new System.EventHandler(this.chkDEFPROPS_CheckedChanged);
			// 
			// btnAbbruch
			// 
			this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnAbbruch.Location = new System.Drawing.Point(8, 239);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(108, 23);
			this.btnAbbruch.TabIndex = 82;
			this.btnAbbruch.Text = "Abbrechen|32,1,100036";
			this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnOK.Location = new System.Drawing.Point(324, 239);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(108, 23);
			this.btnOK.TabIndex = 81;
			this.btnOK.Text = "OK|117, 10, 13";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// lblID
			// 
			this.lblID.AutoSize = true;
			this.lblID.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblID.Location = new System.Drawing.Point(24, 8);
			this.lblID.Name = "lblID";
			this.lblID.Size = new System.Drawing.Size(14, 20);
			this.lblID.TabIndex = 83;
			this.lblID.Text = "-";
			// 
			// lblName
			// 
			this.lblName.AutoSize = true;
			this.lblName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblName.Location = new System.Drawing.Point(104, 8);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(14, 20);
			this.lblName.TabIndex = 84;
			this.lblName.Text = "-";
			// 
			// lblARTCUST
			// 
			this.lblARTCUST.AutoSize = true;
			this.lblARTCUST.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblARTCUST.Location = new System.Drawing.Point(32, 43);
			this.lblARTCUST.Name = "lblARTCUST";
			this.lblARTCUST.Size = new System.Drawing.Size(301, 16);
			this.lblARTCUST.TabIndex = 78;
			this.lblARTCUST.Text = " (bei Artikeln eingetragene Werte: {0} Datensätze)";
			// 
			// lblHATTRI2CUST
			// 
			this.lblHATTRI2CUST.AutoSize = true;
			this.lblHATTRI2CUST.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblHATTRI2CUST.Location = new System.Drawing.Point(32, 89);
			this.lblHATTRI2CUST.Name = "lblHATTRI2CUST";
			this.lblHATTRI2CUST.Size = new System.Drawing.Size(208, 16);
			this.lblHATTRI2CUST.TabIndex = 79;
			this.lblHATTRI2CUST.Text = "(Mapping aus {0}: {1} Datensätze)";
			// 
			// lblDEFPR2WG
			// 
			this.lblDEFPR2WG.AutoSize = true;
			this.lblDEFPR2WG.Enabled = false;
			this.lblDEFPR2WG.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDEFPR2WG.Location = new System.Drawing.Point(51, 161);
			this.lblDEFPR2WG.Name = "lblDEFPR2WG";
			this.lblDEFPR2WG.Size = new System.Drawing.Size(290, 16);
			this.lblDEFPR2WG.TabIndex = 80;
			this.lblDEFPR2WG.Text = "(Warengruppen-Beschränkung: {0} Datensätze)";
			// 
			// frmCustProps_DefPropsLoeschen
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(448, 274);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.lblID);
			this.Controls.Add(this.btnAbbruch);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.grpDEFPROPS);
			this.Name = "frmCustProps_DefPropsLoeschen";
			this.Text = "frmCustProps_Loeschen";
			this.grpDEFPROPS.ResumeLayout(false);
			this.grpDEFPROPS.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		private System.Windows.Forms.GroupBox grpDEFPROPS;
		private HISForm.AI_CheckBox chkDEFPR2WG;
		private HISForm.AI_CheckBox chkHATTRI2CUST;
		private HISForm.AI_CheckBox chkARTCUST;
		private HISForm.AI_CheckBox chkDEFPROPS;
		private HISForm.AI_Button btnAbbruch;
		private HISForm.AI_Button btnOK;
		private HISForm.AI_Label lblID;
		private HISForm.AI_Label lblName;
		private HISForm.AI_Label lblARTCUST;
		private HISForm.AI_Label lblHATTRI2CUST;
		private HISForm.AI_Label lblDEFPR2WG;
	}
}
