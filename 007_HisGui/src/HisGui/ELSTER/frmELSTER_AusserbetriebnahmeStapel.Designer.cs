namespace HisGui.ELSTER
{
    partial class frmELSTER_AusserbetriebnahmeStapel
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
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            this.txtAusserbetriebnahmeGrund = new System.Windows.Forms.TextBox();
            this.lblLabelAusserbetriebnahmeGrund = new HISForm.AI_Label();
            this.txtAusserbetriebnahmeDatum = new System.Windows.Forms.TextBox();
            this.lblLabelAusserbetriebnahmeDatum = new HISForm.AI_Label();
            this.lblAuswahlKassen = new HISForm.AI_Label();
            this.btnAuswahlKassen = new HISForm.AI_Button();
            this.lbAuswahlKassen = new System.Windows.Forms.ListBox();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.SuspendLayout();
            // 
            // txtAusserbetriebnahmeGrund
            // 
            this.txtAusserbetriebnahmeGrund.Location = new System.Drawing.Point(185, 261);
            this.txtAusserbetriebnahmeGrund.MaxLength = 100;
            this.txtAusserbetriebnahmeGrund.Multiline = true;
            this.txtAusserbetriebnahmeGrund.Name = "txtAusserbetriebnahmeGrund";
            this.txtAusserbetriebnahmeGrund.Size = new System.Drawing.Size(376, 40);
            this.txtAusserbetriebnahmeGrund.TabIndex = 102;
            // 
            // lblLabelAusserbetriebnahmeGrund
            // 
            this.lblLabelAusserbetriebnahmeGrund.Location = new System.Drawing.Point(12, 264);
            this.lblLabelAusserbetriebnahmeGrund.Name = "lblLabelAusserbetriebnahmeGrund";
            this.lblLabelAusserbetriebnahmeGrund.Size = new System.Drawing.Size(166, 50);
            this.lblLabelAusserbetriebnahmeGrund.TabIndex = 104;
            this.lblLabelAusserbetriebnahmeGrund.Text = "Grund Außerbetriebnahme (z.B. Systemwechsel oder Geschäftsaufgabe)";
            // 
            // txtAusserbetriebnahmeDatum
            // 
            this.txtAusserbetriebnahmeDatum.Location = new System.Drawing.Point(185, 233);
            this.txtAusserbetriebnahmeDatum.MaxLength = 10;
            this.txtAusserbetriebnahmeDatum.Name = "txtAusserbetriebnahmeDatum";
            this.txtAusserbetriebnahmeDatum.Size = new System.Drawing.Size(80, 22);
            this.txtAusserbetriebnahmeDatum.TabIndex = 101;
            this.txtAusserbetriebnahmeDatum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblLabelAusserbetriebnahmeDatum
            // 
            this.lblLabelAusserbetriebnahmeDatum.AutoSize = true;
            this.lblLabelAusserbetriebnahmeDatum.Location = new System.Drawing.Point(12, 236);
            this.lblLabelAusserbetriebnahmeDatum.Name = "lblLabelAusserbetriebnahmeDatum";
            this.lblLabelAusserbetriebnahmeDatum.Size = new System.Drawing.Size(169, 16);
            this.lblLabelAusserbetriebnahmeDatum.TabIndex = 103;
            this.lblLabelAusserbetriebnahmeDatum.Text = "Datum Außerbetriebnahme";
            // 
            // lblAuswahlKassen
            // 
            this.lblAuswahlKassen.AutoSize = true;
            this.lblAuswahlKassen.Location = new System.Drawing.Point(12, 12);
            this.lblAuswahlKassen.Name = "lblAuswahlKassen";
            this.lblAuswahlKassen.Size = new System.Drawing.Size(166, 16);
            this.lblAuswahlKassen.TabIndex = 108;
            this.lblAuswahlKassen.Text = "Liste ausgewählte Kassen:";
            // 
            // btnAuswahlKassen
            // 
            this.btnAuswahlKassen.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAuswahlKassen.Location = new System.Drawing.Point(482, 31);
            this.btnAuswahlKassen.Margin = new System.Windows.Forms.Padding(4);
            this.btnAuswahlKassen.Name = "btnAuswahlKassen";
            this.btnAuswahlKassen.Size = new System.Drawing.Size(80, 24);
            this.btnAuswahlKassen.TabIndex = 107;
            this.btnAuswahlKassen.Text = "Auswahl";
            this.btnAuswahlKassen.Click += new System.EventHandler(this.btnAuswahlKassen_Click);
            // 
            // lbAuswahlKassen
            // 
            this.lbAuswahlKassen.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbAuswahlKassen.FormattingEnabled = true;
            this.lbAuswahlKassen.ItemHeight = 16;
            this.lbAuswahlKassen.Location = new System.Drawing.Point(15, 31);
            this.lbAuswahlKassen.Name = "lbAuswahlKassen";
            this.lbAuswahlKassen.Size = new System.Drawing.Size(460, 196);
            this.lbAuswahlKassen.TabIndex = 106;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(463, 330);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(100, 44);
            this.btnOK.TabIndex = 182;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            appearance1.TextHAlignAsString = "Center";
            appearance1.TextVAlignAsString = "Middle";
            this.btnAbbruch.Appearance = appearance1;
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(12, 330);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(100, 44);
            this.btnAbbruch.TabIndex = 181;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // frmELSTER_AusserbetriebnahmeStapel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(575, 386);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.lblAuswahlKassen);
            this.Controls.Add(this.btnAuswahlKassen);
            this.Controls.Add(this.lbAuswahlKassen);
            this.Controls.Add(this.txtAusserbetriebnahmeGrund);
            this.Controls.Add(this.lblLabelAusserbetriebnahmeGrund);
            this.Controls.Add(this.txtAusserbetriebnahmeDatum);
            this.Controls.Add(this.lblLabelAusserbetriebnahmeDatum);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "frmELSTER_AusserbetriebnahmeStapel";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "Außerbetriebnahmedaten im Stapel setzen";
            this.Load += new System.EventHandler(this.frmELSTER_AusserbetriebnahmedatumStapel_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.TextBox txtAusserbetriebnahmeGrund;
        internal HISForm.AI_Label lblLabelAusserbetriebnahmeGrund;
        internal System.Windows.Forms.TextBox txtAusserbetriebnahmeDatum;
        internal HISForm.AI_Label lblLabelAusserbetriebnahmeDatum;
        internal HISForm.AI_Label lblAuswahlKassen;
        private HISForm.AI_Button btnAuswahlKassen;
        private System.Windows.Forms.ListBox lbAuswahlKassen;
        private HISForm.AI_Button btnOK;
        internal HISForm.AI_Button btnAbbruch;
    }
}
