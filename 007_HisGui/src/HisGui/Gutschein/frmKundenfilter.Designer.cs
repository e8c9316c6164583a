namespace HisGui.Gutschein
{
  partial class frmKundenfilter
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
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            this.AI_Label1 = new HISForm.AI_Label();
            this.chkMerkmale = new HISForm.AI_CheckBox();
            this.chkKundenNr = new HISForm.AI_CheckBox();
            this.uneKundenNrBis = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
            this.uneKundenNrVon = new Infragistics.Win.UltraWinEditors.UltraNumericEditor();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.lbMerkmale = new System.Windows.Forms.ListBox();
            this.btnMerkmaleAuswahl = new System.Windows.Forms.Button();
            this.btnMerkerAuswahl = new System.Windows.Forms.Button();
            this.lbMerker = new System.Windows.Forms.ListBox();
            this.chkMerker = new HISForm.AI_CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.uneKundenNrBis)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneKundenNrVon)).BeginInit();
            this.SuspendLayout();
            // 
            // AI_Label1
            // 
            this.AI_Label1.AutoSize = true;
            this.AI_Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AI_Label1.Location = new System.Drawing.Point(243, 16);
            this.AI_Label1.Name = "AI_Label1";
            this.AI_Label1.Size = new System.Drawing.Size(26, 16);
            this.AI_Label1.TabIndex = 90;
            this.AI_Label1.Text = "bis";
            // 
            // chkMerkmale
            // 
            this.chkMerkmale.AutoSize = true;
            this.chkMerkmale.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkMerkmale.Location = new System.Drawing.Point(12, 42);
            this.chkMerkmale.Name = "chkMerkmale";
            this.chkMerkmale.Size = new System.Drawing.Size(180, 20);
            this.chkMerkmale.TabIndex = 88;
            this.chkMerkmale.Text = "NUR Kunden mit Merkmal";
            this.chkMerkmale.UseVisualStyleBackColor = true;
            this.chkMerkmale.CheckedChanged += new System.EventHandler(this.chkMerkmale_CheckedChanged);
            // 
            // chkKundenNr
            // 
            this.chkKundenNr.AutoSize = true;
            this.chkKundenNr.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkKundenNr.Location = new System.Drawing.Point(12, 15);
            this.chkKundenNr.Name = "chkKundenNr";
            this.chkKundenNr.Size = new System.Drawing.Size(144, 20);
            this.chkKundenNr.TabIndex = 87;
            this.chkKundenNr.Text = "NUR KundenNr von";
            this.chkKundenNr.UseVisualStyleBackColor = true;
            this.chkKundenNr.CheckedChanged += new System.EventHandler(this.chkKundenNr_CheckedChanged);
            // 
            // uneKundenNrBis
            // 
            this.uneKundenNrBis.Enabled = false;
            this.uneKundenNrBis.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.uneKundenNrBis.Location = new System.Drawing.Point(275, 12);
            this.uneKundenNrBis.MaskInput = "nnnnnn";
            this.uneKundenNrBis.MaxValue = 999999;
            this.uneKundenNrBis.MinValue = 0;
            this.uneKundenNrBis.Name = "uneKundenNrBis";
            this.uneKundenNrBis.Nullable = true;
            this.uneKundenNrBis.PromptChar = '0';
            this.uneKundenNrBis.Size = new System.Drawing.Size(80, 24);
            this.uneKundenNrBis.TabIndex = 86;
            // 
            // uneKundenNrVon
            // 
            this.uneKundenNrVon.Enabled = false;
            this.uneKundenNrVon.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.uneKundenNrVon.Location = new System.Drawing.Point(157, 12);
            this.uneKundenNrVon.MaskInput = "nnnnnn";
            this.uneKundenNrVon.MaxValue = 999999;
            this.uneKundenNrVon.MinValue = 0;
            this.uneKundenNrVon.Name = "uneKundenNrVon";
            this.uneKundenNrVon.Nullable = true;
            this.uneKundenNrVon.PromptChar = '0';
            this.uneKundenNrVon.Size = new System.Drawing.Size(80, 24);
            this.uneKundenNrVon.TabIndex = 85;
            // 
            // btnOK
            // 
            appearance1.TextHAlignAsString = "Center";
            appearance1.TextVAlignAsString = "Middle";
            this.btnOK.Appearance = appearance1;
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(419, 189);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(80, 23);
            this.btnOK.TabIndex = 91;
            this.btnOK.Text = "OK|32,1,10035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            appearance2.TextHAlignAsString = "Center";
            appearance2.TextVAlignAsString = "Middle";
            this.btnAbbruch.Appearance = appearance2;
            this.btnAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAbbruch.Location = new System.Drawing.Point(12, 189);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(80, 23);
            this.btnAbbruch.TabIndex = 92;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // lbMerkmale
            // 
            this.lbMerkmale.Enabled = false;
            this.lbMerkmale.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbMerkmale.FormattingEnabled = true;
            this.lbMerkmale.ItemHeight = 16;
            this.lbMerkmale.Location = new System.Drawing.Point(198, 42);
            this.lbMerkmale.Name = "lbMerkmale";
            this.lbMerkmale.Size = new System.Drawing.Size(211, 36);
            this.lbMerkmale.TabIndex = 93;
            // 
            // btnMerkmaleAuswahl
            // 
            this.btnMerkmaleAuswahl.Enabled = false;
            this.btnMerkmaleAuswahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnMerkmaleAuswahl.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnMerkmaleAuswahl.Location = new System.Drawing.Point(415, 39);
            this.btnMerkmaleAuswahl.Name = "btnMerkmaleAuswahl";
            this.btnMerkmaleAuswahl.Size = new System.Drawing.Size(97, 23);
            this.btnMerkmaleAuswahl.TabIndex = 94;
            this.btnMerkmaleAuswahl.Text = "Auswahl";
            this.btnMerkmaleAuswahl.Click += new System.EventHandler(this.btnMerkmaleAuswahl_Click);
            // 
            // btnMerkerAuswahl
            // 
            this.btnMerkerAuswahl.Enabled = false;
            this.btnMerkerAuswahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnMerkerAuswahl.ForeColor = System.Drawing.SystemColors.ControlText;
            this.btnMerkerAuswahl.Location = new System.Drawing.Point(415, 81);
            this.btnMerkerAuswahl.Name = "btnMerkerAuswahl";
            this.btnMerkerAuswahl.Size = new System.Drawing.Size(97, 23);
            this.btnMerkerAuswahl.TabIndex = 97;
            this.btnMerkerAuswahl.Text = "Auswahl";
            this.btnMerkerAuswahl.Click += new System.EventHandler(this.btnMerkerAuswahl_Click);
            // 
            // lbMerker
            // 
            this.lbMerker.Enabled = false;
            this.lbMerker.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbMerker.FormattingEnabled = true;
            this.lbMerker.ItemHeight = 16;
            this.lbMerker.Location = new System.Drawing.Point(198, 84);
            this.lbMerker.Name = "lbMerker";
            this.lbMerker.Size = new System.Drawing.Size(211, 36);
            this.lbMerker.TabIndex = 96;
            // 
            // chkMerker
            // 
            this.chkMerker.AutoSize = true;
            this.chkMerker.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkMerker.Location = new System.Drawing.Point(12, 84);
            this.chkMerker.Name = "chkMerker";
            this.chkMerker.Size = new System.Drawing.Size(175, 20);
            this.chkMerker.TabIndex = 95;
            this.chkMerker.Text = "NUR Kunden aus Merker";
            this.chkMerker.UseVisualStyleBackColor = true;
            this.chkMerker.CheckedChanged += new System.EventHandler(this.chkMerker_CheckedChanged);
            // 
            // frmKundenfilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(523, 264);
            this.Controls.Add(this.btnMerkerAuswahl);
            this.Controls.Add(this.lbMerker);
            this.Controls.Add(this.chkMerker);
            this.Controls.Add(this.btnMerkmaleAuswahl);
            this.Controls.Add(this.lbMerkmale);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.AI_Label1);
            this.Controls.Add(this.chkMerkmale);
            this.Controls.Add(this.chkKundenNr);
            this.Controls.Add(this.uneKundenNrBis);
            this.Controls.Add(this.uneKundenNrVon);
            this.Name = "frmKundenfilter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Kunden-Filter";
            this.Load += new System.EventHandler(this.frmKundenfilter_Load);
            ((System.ComponentModel.ISupportInitialize)(this.uneKundenNrBis)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.uneKundenNrVon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

    }

    #endregion

    private HISForm.AI_Label AI_Label1;
    private HISForm.AI_CheckBox chkMerkmale;
    private HISForm.AI_CheckBox chkKundenNr;
    internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneKundenNrBis;
    internal Infragistics.Win.UltraWinEditors.UltraNumericEditor uneKundenNrVon;
    internal HISForm.AI_Button btnOK;
    internal HISForm.AI_Button btnAbbruch;
    private System.Windows.Forms.ListBox lbMerkmale;
    internal System.Windows.Forms.Button btnMerkmaleAuswahl;
    internal System.Windows.Forms.Button btnMerkerAuswahl;
    private System.Windows.Forms.ListBox lbMerker;
    private HISForm.AI_CheckBox chkMerker;
  }
}
