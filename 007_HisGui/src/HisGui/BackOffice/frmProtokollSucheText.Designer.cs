namespace HisGui.BackOffice
{
    partial class frmProtokollSucheText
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
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.cbSuchText = new System.Windows.Forms.ComboBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(337, 60);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK|32,1,100035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Location = new System.Drawing.Point(12, 60);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
            this.btnAbbruch.TabIndex = 2;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // cbSuchText
            // 
            this.cbSuchText.FormattingEnabled = true;
            this.cbSuchText.Location = new System.Drawing.Point(12, 25);
            this.cbSuchText.Name = "cbSuchText";
            this.cbSuchText.Size = new System.Drawing.Size(400, 21);
            this.cbSuchText.TabIndex = 0;
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new System.Drawing.Point(12, 9);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(234, 13);
            this.aI_Label1.TabIndex = 8;
            this.aI_Label1.Text = "Such-Text eingeben oder auswählen:|117, 7, 52";
            // 
            // frmProtokollSucheText
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 90);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.cbSuchText);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Name = "frmProtokollSucheText";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Suche Text ...|117, 7, 50";
            this.Load += new System.EventHandler(this.frmProtokollSucheText_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        private System.Windows.Forms.ComboBox cbSuchText;
        private HISForm.AI_Label aI_Label1;
    }
}
