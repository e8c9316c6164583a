namespace HisGui
{
    partial class AI_NachrichtMitBestaetigung
    {
        private System.ComponentModel.IContainer components;

        internal HISForm.AI_Button m_btnAbbruch;
        internal HISForm.AI_Button m_btnOK;
        internal HISForm.AI_Label m_lblNachricht;
        private System.Windows.Forms.TextBox m_txtBestaetigung;
        internal HISForm.AI_Label m_lblHinweisBestaetigung;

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
            this.m_btnAbbruch = new HISForm.AI_Button();
            this.m_btnOK = new HISForm.AI_Button();
            this.m_lblNachricht = new HISForm.AI_Label();
            this.m_txtBestaetigung = new System.Windows.Forms.TextBox();
            this.m_lblHinweisBestaetigung = new HISForm.AI_Label();
            this.SuspendLayout();

            // m_btnAbbruch
            this.m_btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.m_btnAbbruch.Appearance = new Infragistics.Win.Appearance();
            ((Infragistics.Win.Appearance)this.m_btnAbbruch.Appearance).TextHAlignAsString = "Center";
            ((Infragistics.Win.Appearance)this.m_btnAbbruch.Appearance).TextVAlignAsString = "Middle";
            this.m_btnAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_btnAbbruch.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_btnAbbruch.Location = new System.Drawing.Point(13, 240);
            this.m_btnAbbruch.Margin = new System.Windows.Forms.Padding(4);
            this.m_btnAbbruch.Name = "m_btnAbbruch";
            this.m_btnAbbruch.Size = new System.Drawing.Size(107, 28);
            this.m_btnAbbruch.TabIndex = 2;
            this.m_btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.m_btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);

            // m_btnOK
            this.m_btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.m_btnOK.Appearance = new Infragistics.Win.Appearance();
            ((Infragistics.Win.Appearance)this.m_btnOK.Appearance).TextHAlignAsString = "Center";
            ((Infragistics.Win.Appearance)this.m_btnOK.Appearance).TextVAlignAsString = "Middle";
            this.m_btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_btnOK.Location = new System.Drawing.Point(384, 240);
            this.m_btnOK.Margin = new System.Windows.Forms.Padding(4);
            this.m_btnOK.Name = "m_btnOK";
            this.m_btnOK.Size = new System.Drawing.Size(107, 28);
            this.m_btnOK.TabIndex = 1;
            this.m_btnOK.Text = "OK|32,1,10035";
            this.m_btnOK.Click += new System.EventHandler(this.btnOK_Click);

            // m_lblNachricht
            this.m_lblNachricht.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.m_lblNachricht.Location = new System.Drawing.Point(12, 12);
            this.m_lblNachricht.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.m_lblNachricht.Name = "m_lblNachricht";
            this.m_lblNachricht.Size = new System.Drawing.Size(480, 144);
            this.m_lblNachricht.TabIndex = 182;
            this.m_lblNachricht.Text = "-";
            this.m_lblNachricht.TextAlign = System.Drawing.ContentAlignment.TopCenter;

            // m_txtBestaetigung
            this.m_txtBestaetigung.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom));
            this.m_txtBestaetigung.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_txtBestaetigung.Location = new System.Drawing.Point(210, 203);
            this.m_txtBestaetigung.Name = "m_txtBestaetigung";
            this.m_txtBestaetigung.Size = new System.Drawing.Size(100, 26);
            this.m_txtBestaetigung.TabIndex = 0;
            this.m_txtBestaetigung.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;

            // m_lblHinweisBestaetigung
            this.m_lblHinweisBestaetigung.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.m_lblHinweisBestaetigung.Location = new System.Drawing.Point(12, 162);
            this.m_lblHinweisBestaetigung.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.m_lblHinweisBestaetigung.Name = "m_lblHinweisBestaetigung";
            this.m_lblHinweisBestaetigung.Size = new System.Drawing.Size(480, 36);
            this.m_lblHinweisBestaetigung.TabIndex = 184;
            this.m_lblHinweisBestaetigung.Text = "Bitte geben Sie zur Bestätigung den Code {0} ein, oder brechen Sie ab!|25, 49, 1" +
    "";
            this.m_lblHinweisBestaetigung.TextAlign = System.Drawing.ContentAlignment.BottomCenter;

            // AI_NachrichtMitBestaetigung
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(504, 281);
            this.ControlBox = false;
            this.Controls.Add(this.m_lblHinweisBestaetigung);
            this.Controls.Add(this.m_txtBestaetigung);
            this.Controls.Add(this.m_lblNachricht);
            this.Controls.Add(this.m_btnOK);
            this.Controls.Add(this.m_btnAbbruch);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "AI_NachrichtMitBestaetigung";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Nachricht mit Bestätigung";
            this.Load += new System.EventHandler(this.NachrichtMitBestaetigung_Load);
            this.Activated += new System.EventHandler(this.AI_NachrichtMitBestaetigung_Activated);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
