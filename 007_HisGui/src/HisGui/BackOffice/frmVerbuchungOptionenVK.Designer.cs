namespace HisGui.BackOffice {
	partial class frmVerbuchungOptionenVK {
		private System.ComponentModel.IContainer components;
		internal HISForm.AI_CheckBox chkFehlerhafteReklamationenBuchen;
		internal HISForm.AI_Button btnOK;
		internal HISForm.AI_Button btnAbbruch;
		internal HISForm.AI_CheckBox chkBuchungsgrenzeBeachten;
		internal HISForm.AI_CheckBox chkMonatsabschlussBeachten;
		internal HISForm.AI_CheckBox chkFehlerhafteRuecknahmenBuchen;
		internal HISForm.AI_CheckBox chkFehlerhafteVerkaeufeBuchen;
		internal HISForm.AI_Label AI_Label1;

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			this.chkFehlerhafteReklamationenBuchen = new HISForm.AI_CheckBox();
			this.btnOK = new HISForm.AI_Button();
			this.btnAbbruch = new HISForm.AI_Button();
			this.chkBuchungsgrenzeBeachten = new HISForm.AI_CheckBox();
			this.chkMonatsabschlussBeachten = new HISForm.AI_CheckBox();
			this.chkFehlerhafteRuecknahmenBuchen = new HISForm.AI_CheckBox();
			this.chkFehlerhafteVerkaeufeBuchen = new HISForm.AI_CheckBox();
			this.AI_Label1 = new HISForm.AI_Label();
			this.SuspendLayout();
			// 
			// chkFehlerhafteReklamationenBuchen
			// 
			this.chkFehlerhafteReklamationenBuchen.AutoSize = true;
			this.chkFehlerhafteReklamationenBuchen.Location = new System.Drawing.Point(16, 136);
			this.chkFehlerhafteReklamationenBuchen.Name = "chkFehlerhafteReklamationenBuchen";
			this.chkFehlerhafteReklamationenBuchen.Size = new System.Drawing.Size(316, 17);
			this.chkFehlerhafteReklamationenBuchen.TabIndex = 19;
			this.chkFehlerhafteReklamationenBuchen.Text = "Reklamationen trotz fehlendem Verkauf verbuchen|117, 14, 5";
			this.chkFehlerhafteReklamationenBuchen.UseVisualStyleBackColor = true;
			// 
			// btnOK
			// 
			appearance1.TextHAlignAsString = "Center";
			appearance1.TextVAlignAsString = "Middle";
			this.btnOK.Appearance = appearance1;
			this.btnOK.Location = new System.Drawing.Point(256, 230);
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
			this.btnAbbruch.Location = new System.Drawing.Point(16, 230);
			this.btnAbbruch.Name = "btnAbbruch";
			this.btnAbbruch.Size = new System.Drawing.Size(120, 40);
			this.btnAbbruch.TabIndex = 18;
			this.btnAbbruch.Text = "Abbrechen|32,1,100036";
			this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
			// 
			// chkBuchungsgrenzeBeachten
			// 
			this.chkBuchungsgrenzeBeachten.AutoSize = true;
			this.chkBuchungsgrenzeBeachten.Location = new System.Drawing.Point(16, 192);
			this.chkBuchungsgrenzeBeachten.Name = "chkBuchungsgrenzeBeachten";
			this.chkBuchungsgrenzeBeachten.Size = new System.Drawing.Size(204, 17);
			this.chkBuchungsgrenzeBeachten.TabIndex = 16;
			this.chkBuchungsgrenzeBeachten.Text = "Buchungsgrenze beachten|117, 14, 7";
			this.chkBuchungsgrenzeBeachten.UseVisualStyleBackColor = true;
			// 
			// chkMonatsabschlussBeachten
			// 
			this.chkMonatsabschlussBeachten.AutoSize = true;
			this.chkMonatsabschlussBeachten.Location = new System.Drawing.Point(16, 164);
			this.chkMonatsabschlussBeachten.Name = "chkMonatsabschlussBeachten";
			this.chkMonatsabschlussBeachten.Size = new System.Drawing.Size(206, 17);
			this.chkMonatsabschlussBeachten.TabIndex = 13;
			this.chkMonatsabschlussBeachten.Text = "Monatsabschluss beachten|117, 14, 6";
			this.chkMonatsabschlussBeachten.UseVisualStyleBackColor = true;
			// 
			// chkFehlerhafteRuecknahmenBuchen
			// 
			this.chkFehlerhafteRuecknahmenBuchen.AutoSize = true;
			this.chkFehlerhafteRuecknahmenBuchen.Location = new System.Drawing.Point(16, 108);
			this.chkFehlerhafteRuecknahmenBuchen.Name = "chkFehlerhafteRuecknahmenBuchen";
			this.chkFehlerhafteRuecknahmenBuchen.Size = new System.Drawing.Size(309, 17);
			this.chkFehlerhafteRuecknahmenBuchen.TabIndex = 14;
			this.chkFehlerhafteRuecknahmenBuchen.Text = "Rücknahmen trotz fehlendem Verkauf verbuchen|117, 14, 4";
			this.chkFehlerhafteRuecknahmenBuchen.UseVisualStyleBackColor = true;
			// 
			// chkFehlerhafteVerkaeufeBuchen
			// 
			this.chkFehlerhafteVerkaeufeBuchen.AutoSize = true;
			this.chkFehlerhafteVerkaeufeBuchen.Location = new System.Drawing.Point(16, 80);
			this.chkFehlerhafteVerkaeufeBuchen.Name = "chkFehlerhafteVerkaeufeBuchen";
			this.chkFehlerhafteVerkaeufeBuchen.Size = new System.Drawing.Size(257, 17);
			this.chkFehlerhafteVerkaeufeBuchen.TabIndex = 15;
			this.chkFehlerhafteVerkaeufeBuchen.Text = "Verkäufe trotz Fehlbestand verbuchen|117, 14, 3";
			this.chkFehlerhafteVerkaeufeBuchen.UseVisualStyleBackColor = true;
			// 
			// AI_Label1
			// 
			this.AI_Label1.Location = new System.Drawing.Point(16, 16);
			this.AI_Label1.Name = "AI_Label1";
			this.AI_Label1.Size = new System.Drawing.Size(360, 56);
			this.AI_Label1.TabIndex = 12;
			this.AI_Label1.Text = "Wenn Sie markierten Zeilen verbuchen wollen, legen Sie bitte Ihre Einstellungen für die Verbuchung fest und klicken dann auf OK.|117, 14, 2";
			// 
			// frmVerbuchungOptionenVK
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(392, 285);
			this.ControlBox = false;
			this.Controls.Add(this.chkFehlerhafteReklamationenBuchen);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnAbbruch);
			this.Controls.Add(this.chkBuchungsgrenzeBeachten);
			this.Controls.Add(this.chkMonatsabschlussBeachten);
			this.Controls.Add(this.chkFehlerhafteRuecknahmenBuchen);
			this.Controls.Add(this.chkFehlerhafteVerkaeufeBuchen);
			this.Controls.Add(this.AI_Label1);
			this.Name = "frmVerbuchungOptionenVK";
			this.Text = "Buchnungseinstellungen|117, 14, 1";
			this.Load += new System.EventHandler(this.frmVerbuchungOptionenVK_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
