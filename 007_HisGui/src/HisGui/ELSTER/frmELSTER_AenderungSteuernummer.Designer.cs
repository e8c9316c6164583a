namespace HisGui.ELSTER
{
    partial class frmELSTER_AenderungSteuernummer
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.btnUebernehmen = new HISForm.AI_Button();
            this.btnNext = new HISForm.AI_Button();
            this.btnPrevious = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.txtGueltigAb = new System.Windows.Forms.TextBox();
            this.lblLabelAnschaffungDatum = new HISForm.AI_Label();
            this.txtGueltigBis = new System.Windows.Forms.TextBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.lblLabelGueltigAb = new HISForm.AI_Label();
            this.aI_Label3 = new HISForm.AI_Label();
            this.lblELSTERStNrNEU = new HISForm.AI_Label();
            this.lblELSTERStNrALT = new HISForm.AI_Label();
            this.lblLabelFirma = new HISForm.AI_Label();
            this.txtAllgAngabenNEU = new System.Windows.Forms.TextBox();
            this.txtAllgAngabenALT = new System.Windows.Forms.TextBox();
            this.aI_Label4 = new HISForm.AI_Label();
            this.aI_Label5 = new HISForm.AI_Label();
            this.SuspendLayout();
            // 
            // btnUebernehmen
            // 
            this.btnUebernehmen.Enabled = false;
            this.btnUebernehmen.Location = new System.Drawing.Point(694, 258);
            this.btnUebernehmen.Margin = new System.Windows.Forms.Padding(4);
            this.btnUebernehmen.Name = "btnUebernehmen";
            this.btnUebernehmen.Size = new System.Drawing.Size(100, 44);
            this.btnUebernehmen.TabIndex = 1;
            this.btnUebernehmen.Text = "Übernehmen\r\n";
            this.btnUebernehmen.Click += new System.EventHandler(this.btnUebernehmen_Click);
            // 
            // btnNext
            // 
            this.btnNext.Location = new System.Drawing.Point(462, 258);
            this.btnNext.Margin = new System.Windows.Forms.Padding(4);
            this.btnNext.Name = "btnNext";
            this.btnNext.Size = new System.Drawing.Size(100, 44);
            this.btnNext.TabIndex = 2;
            this.btnNext.Text = "Vor  ->";
            this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
            // 
            // btnPrevious
            // 
            this.btnPrevious.Location = new System.Drawing.Point(354, 258);
            this.btnPrevious.Margin = new System.Windows.Forms.Padding(4);
            this.btnPrevious.Name = "btnPrevious";
            this.btnPrevious.Size = new System.Drawing.Size(100, 44);
            this.btnPrevious.TabIndex = 120;
            this.btnPrevious.Text = "<-  Zurück";
            this.btnPrevious.Click += new System.EventHandler(this.btnPrevious_Click);
            // 
            // btnOK
            // 
            this.btnOK.Enabled = false;
            this.btnOK.Location = new System.Drawing.Point(802, 258);
            this.btnOK.Margin = new System.Windows.Forms.Padding(4);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(100, 44);
            this.btnOK.TabIndex = 3;
            this.btnOK.Text = "Übernehmen\r\n+ OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Location = new System.Drawing.Point(16, 258);
            this.btnAbbruch.Margin = new System.Windows.Forms.Padding(4);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(100, 44);
            this.btnAbbruch.TabIndex = 118;
            this.btnAbbruch.Text = "Abbrechen";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // txtGueltigAb
            // 
            this.txtGueltigAb.Location = new System.Drawing.Point(342, 177);
            this.txtGueltigAb.Margin = new System.Windows.Forms.Padding(4);
            this.txtGueltigAb.MaxLength = 10;
            this.txtGueltigAb.Name = "txtGueltigAb";
            this.txtGueltigAb.Size = new System.Drawing.Size(80, 22);
            this.txtGueltigAb.TabIndex = 0;
            this.txtGueltigAb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtGueltigAb.TextChanged += new System.EventHandler(this.txtGueltigAb_TextChanged);
            // 
            // lblLabelAnschaffungDatum
            // 
            this.lblLabelAnschaffungDatum.AutoSize = true;
            this.lblLabelAnschaffungDatum.Location = new System.Drawing.Point(13, 180);
            this.lblLabelAnschaffungDatum.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLabelAnschaffungDatum.Name = "lblLabelAnschaffungDatum";
            this.lblLabelAnschaffungDatum.Size = new System.Drawing.Size(126, 16);
            this.lblLabelAnschaffungDatum.TabIndex = 122;
            this.lblLabelAnschaffungDatum.Text = "ELSTER-StNr NEU:";
            // 
            // txtGueltigBis
            // 
            this.txtGueltigBis.Enabled = false;
            this.txtGueltigBis.Location = new System.Drawing.Point(788, 177);
            this.txtGueltigBis.Margin = new System.Windows.Forms.Padding(4);
            this.txtGueltigBis.MaxLength = 10;
            this.txtGueltigBis.Name = "txtGueltigBis";
            this.txtGueltigBis.Size = new System.Drawing.Size(80, 22);
            this.txtGueltigBis.TabIndex = 123;
            this.txtGueltigBis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new System.Drawing.Point(459, 180);
            this.aI_Label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(122, 16);
            this.aI_Label1.TabIndex = 124;
            this.aI_Label1.Text = "ELSTER-StNr ALT:";
            // 
            // lblLabelGueltigAb
            // 
            this.lblLabelGueltigAb.AutoSize = true;
            this.lblLabelGueltigAb.Location = new System.Drawing.Point(275, 180);
            this.lblLabelGueltigAb.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLabelGueltigAb.Name = "lblLabelGueltigAb";
            this.lblLabelGueltigAb.Size = new System.Drawing.Size(59, 16);
            this.lblLabelGueltigAb.TabIndex = 125;
            this.lblLabelGueltigAb.Text = "gültig ab";
            // 
            // aI_Label3
            // 
            this.aI_Label3.AutoSize = true;
            this.aI_Label3.Location = new System.Drawing.Point(719, 180);
            this.aI_Label3.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.aI_Label3.Name = "aI_Label3";
            this.aI_Label3.Size = new System.Drawing.Size(61, 16);
            this.aI_Label3.TabIndex = 126;
            this.aI_Label3.Text = "gültig bis";
            // 
            // lblELSTERStNrNEU
            // 
            this.lblELSTERStNrNEU.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblELSTERStNrNEU.Location = new System.Drawing.Point(147, 180);
            this.lblELSTERStNrNEU.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblELSTERStNrNEU.Name = "lblELSTERStNrNEU";
            this.lblELSTERStNrNEU.Size = new System.Drawing.Size(120, 16);
            this.lblELSTERStNrNEU.TabIndex = 129;
            this.lblELSTERStNrNEU.Text = "-";
            // 
            // lblELSTERStNrALT
            // 
            this.lblELSTERStNrALT.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblELSTERStNrALT.Location = new System.Drawing.Point(593, 180);
            this.lblELSTERStNrALT.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblELSTERStNrALT.Name = "lblELSTERStNrALT";
            this.lblELSTERStNrALT.Size = new System.Drawing.Size(120, 16);
            this.lblELSTERStNrALT.TabIndex = 130;
            this.lblELSTERStNrALT.Text = "-";
            // 
            // lblLabelFirma
            // 
            this.lblLabelFirma.AutoSize = true;
            this.lblLabelFirma.Location = new System.Drawing.Point(13, 12);
            this.lblLabelFirma.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLabelFirma.Name = "lblLabelFirma";
            this.lblLabelFirma.Size = new System.Drawing.Size(224, 16);
            this.lblLabelFirma.TabIndex = 131;
            this.lblLabelFirma.Text = "Firma / Angaben nat. Person NEU: *)";
            // 
            // txtAllgAngabenNEU
            // 
            this.txtAllgAngabenNEU.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtAllgAngabenNEU.Location = new System.Drawing.Point(16, 31);
            this.txtAllgAngabenNEU.MaxLength = 15;
            this.txtAllgAngabenNEU.Multiline = true;
            this.txtAllgAngabenNEU.Name = "txtAllgAngabenNEU";
            this.txtAllgAngabenNEU.ReadOnly = true;
            this.txtAllgAngabenNEU.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtAllgAngabenNEU.Size = new System.Drawing.Size(440, 136);
            this.txtAllgAngabenNEU.TabIndex = 3;
            this.txtAllgAngabenNEU.TabStop = false;
            this.txtAllgAngabenNEU.WordWrap = false;
            // 
            // txtAllgAngabenALT
            // 
            this.txtAllgAngabenALT.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtAllgAngabenALT.Location = new System.Drawing.Point(462, 31);
            this.txtAllgAngabenALT.MaxLength = 15;
            this.txtAllgAngabenALT.Multiline = true;
            this.txtAllgAngabenALT.Name = "txtAllgAngabenALT";
            this.txtAllgAngabenALT.ReadOnly = true;
            this.txtAllgAngabenALT.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtAllgAngabenALT.Size = new System.Drawing.Size(440, 136);
            this.txtAllgAngabenALT.TabIndex = 134;
            this.txtAllgAngabenALT.WordWrap = false;
            // 
            // aI_Label4
            // 
            this.aI_Label4.AutoSize = true;
            this.aI_Label4.Location = new System.Drawing.Point(459, 12);
            this.aI_Label4.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.aI_Label4.Name = "aI_Label4";
            this.aI_Label4.Size = new System.Drawing.Size(208, 16);
            this.aI_Label4.TabIndex = 135;
            this.aI_Label4.Text = "Firma / Angaben nat. Person ALT:";
            // 
            // aI_Label5
            // 
            this.aI_Label5.Location = new System.Drawing.Point(13, 220);
            this.aI_Label5.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.aI_Label5.Name = "aI_Label5";
            this.aI_Label5.Size = new System.Drawing.Size(889, 20);
            this.aI_Label5.TabIndex = 136;
            this.aI_Label5.Text = "*) Sollten die angezeigten Daten veraltet / falsch sein, müssen diese im Firmenstamm korrigiert werden, BEVOR der Delta-Export durchgeführt wird. ";
            // 
            // frmELSTER_AenderungSteuernummer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(913, 315);
            this.ControlBox = false;
            this.Controls.Add(this.aI_Label5);
            this.Controls.Add(this.aI_Label4);
            this.Controls.Add(this.txtAllgAngabenALT);
            this.Controls.Add(this.txtAllgAngabenNEU);
            this.Controls.Add(this.lblLabelFirma);
            this.Controls.Add(this.lblELSTERStNrALT);
            this.Controls.Add(this.lblELSTERStNrNEU);
            this.Controls.Add(this.aI_Label3);
            this.Controls.Add(this.lblLabelGueltigAb);
            this.Controls.Add(this.txtGueltigBis);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.txtGueltigAb);
            this.Controls.Add(this.lblLabelAnschaffungDatum);
            this.Controls.Add(this.btnUebernehmen);
            this.Controls.Add(this.btnNext);
            this.Controls.Add(this.btnPrevious);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "frmELSTER_AenderungSteuernummer";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Änderung Steuernummer";
            this.Load += new System.EventHandler(this.frmELSTER_AenderungSteuernummer_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private HISForm.AI_Button btnUebernehmen;
        private HISForm.AI_Button btnNext;
        private HISForm.AI_Button btnPrevious;
        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        internal System.Windows.Forms.TextBox txtGueltigAb;
        internal HISForm.AI_Label lblLabelAnschaffungDatum;
        internal System.Windows.Forms.TextBox txtGueltigBis;
        internal HISForm.AI_Label aI_Label1;
        internal HISForm.AI_Label lblLabelGueltigAb;
        internal HISForm.AI_Label aI_Label3;
        internal HISForm.AI_Label lblELSTERStNrNEU;
        internal HISForm.AI_Label lblELSTERStNrALT;
        internal HISForm.AI_Label lblLabelFirma;
        internal System.Windows.Forms.TextBox txtAllgAngabenNEU;
        internal System.Windows.Forms.TextBox txtAllgAngabenALT;
        internal HISForm.AI_Label aI_Label4;
        internal HISForm.AI_Label aI_Label5;
    }
}
