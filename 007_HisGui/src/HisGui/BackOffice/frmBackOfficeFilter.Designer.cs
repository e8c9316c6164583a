namespace HisGui.BackOffice
{
    partial class frmBackOfficeFilter
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.aI_Label1 = new HISForm.AI_Label();
            this.chkStatusUngebucht = new HISForm.AI_CheckBox();
            this.chkBuchungDatum = new HISForm.AI_CheckBox();
            this.chkImportDatum = new HISForm.AI_CheckBox();
            this.chkVorgangDatum = new HISForm.AI_CheckBox();
            this.chkStatusGebucht = new HISForm.AI_CheckBox();
            this.dtpBuchungDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.lblVorgangDatum_Von = new HISForm.AI_Label();
            this.lblVorgangDatum_Bis = new HISForm.AI_Label();
            this.lblImportDatum_Von = new HISForm.AI_Label();
            this.lblImportDatum_Bis = new HISForm.AI_Label();
            this.lblBuchungDatum_Von = new HISForm.AI_Label();
            this.lblBuchungDatum_Bis = new HISForm.AI_Label();
            this.chkFilialauswahl = new HISForm.AI_CheckBox();
            this.btnFilialauswahl = new System.Windows.Forms.Button();
            this.txtFilialauswahl = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(863, 92);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK|32,1,100035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Location = new System.Drawing.Point(782, 92);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
            this.btnAbbruch.TabIndex = 3;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new System.Drawing.Point(12, 14);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(127, 13);
            this.aI_Label1.TabIndex = 29;
            this.aI_Label1.Text = "Buchungsstatus|117, 8, 1";
            // 
            // chkStatusUngebucht
            // 
            this.chkStatusUngebucht.AutoSize = true;
            this.chkStatusUngebucht.Checked = true;
            this.chkStatusUngebucht.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkStatusUngebucht.Location = new System.Drawing.Point(15, 34);
            this.chkStatusUngebucht.Name = "chkStatusUngebucht";
            this.chkStatusUngebucht.Size = new System.Drawing.Size(121, 17);
            this.chkStatusUngebucht.TabIndex = 28;
            this.chkStatusUngebucht.Text = "ungebucht|117, 8, 2";
            this.chkStatusUngebucht.UseVisualStyleBackColor = true;
            // 
            // chkBuchungDatum
            // 
            this.chkBuchungDatum.AutoSize = true;
            this.chkBuchungDatum.Location = new System.Drawing.Point(505, 12);
            this.chkBuchungDatum.Name = "chkBuchungDatum";
            this.chkBuchungDatum.Size = new System.Drawing.Size(214, 17);
            this.chkBuchungDatum.TabIndex = 25;
            this.chkBuchungDatum.Text = "Buchungsdatum einschränken|117, 8, 5";
            this.chkBuchungDatum.UseVisualStyleBackColor = true;
            this.chkBuchungDatum.CheckedChanged += new System.EventHandler(this.chkBuchungDatum_CheckedChanged);
            // 
            // chkImportDatum
            // 
            this.chkImportDatum.AutoSize = true;
            this.chkImportDatum.Location = new System.Drawing.Point(731, 12);
            this.chkImportDatum.Name = "chkImportDatum";
            this.chkImportDatum.Size = new System.Drawing.Size(195, 17);
            this.chkImportDatum.TabIndex = 24;
            this.chkImportDatum.Text = "Importdatum einschränken|117, 8, 6";
            this.chkImportDatum.UseVisualStyleBackColor = true;
            this.chkImportDatum.CheckedChanged += new System.EventHandler(this.chkImportDatum_CheckedChanged);
            // 
            // chkVorgangDatum
            // 
            this.chkVorgangDatum.AutoSize = true;
            this.chkVorgangDatum.Location = new System.Drawing.Point(280, 12);
            this.chkVorgangDatum.Name = "chkVorgangDatum";
            this.chkVorgangDatum.Size = new System.Drawing.Size(211, 17);
            this.chkVorgangDatum.TabIndex = 27;
            this.chkVorgangDatum.Text = "Vorgangsdatum einschränken|117, 8, 4";
            this.chkVorgangDatum.UseVisualStyleBackColor = true;
            this.chkVorgangDatum.CheckedChanged += new System.EventHandler(this.chkVorgangDatum_CheckedChanged);
            // 
            // chkStatusGebucht
            // 
            this.chkStatusGebucht.AutoSize = true;
            this.chkStatusGebucht.Location = new System.Drawing.Point(15, 54);
            this.chkStatusGebucht.Name = "chkStatusGebucht";
            this.chkStatusGebucht.Size = new System.Drawing.Size(109, 17);
            this.chkStatusGebucht.TabIndex = 26;
            this.chkStatusGebucht.Text = "gebucht|117, 8, 3";
            this.chkStatusGebucht.UseVisualStyleBackColor = true;
            // 
            // dtpBuchungDatumZeit_Bis
            // 
            this.dtpBuchungDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpBuchungDatumZeit_Bis.Location = new System.Drawing.Point(640, 56);
            this.dtpBuchungDatumZeit_Bis.Name = "dtpBuchungDatumZeit_Bis";
            this.dtpBuchungDatumZeit_Bis.ShowUpDown = true;
            this.dtpBuchungDatumZeit_Bis.Size = new System.Drawing.Size(73, 20);
            this.dtpBuchungDatumZeit_Bis.TabIndex = 21;
            // 
            // dtpImportDatumZeit_Bis
            // 
            this.dtpImportDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpImportDatumZeit_Bis.Location = new System.Drawing.Point(865, 56);
            this.dtpImportDatumZeit_Bis.Name = "dtpImportDatumZeit_Bis";
            this.dtpImportDatumZeit_Bis.ShowUpDown = true;
            this.dtpImportDatumZeit_Bis.Size = new System.Drawing.Size(73, 20);
            this.dtpImportDatumZeit_Bis.TabIndex = 22;
            // 
            // dtpVorgangDatumZeit_Bis
            // 
            this.dtpVorgangDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpVorgangDatumZeit_Bis.Location = new System.Drawing.Point(415, 56);
            this.dtpVorgangDatumZeit_Bis.Name = "dtpVorgangDatumZeit_Bis";
            this.dtpVorgangDatumZeit_Bis.ShowUpDown = true;
            this.dtpVorgangDatumZeit_Bis.Size = new System.Drawing.Size(73, 20);
            this.dtpVorgangDatumZeit_Bis.TabIndex = 23;
            // 
            // dtpBuchungDatum_Bis
            // 
            this.dtpBuchungDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpBuchungDatum_Bis.Location = new System.Drawing.Point(535, 56);
            this.dtpBuchungDatum_Bis.Name = "dtpBuchungDatum_Bis";
            this.dtpBuchungDatum_Bis.Size = new System.Drawing.Size(96, 20);
            this.dtpBuchungDatum_Bis.TabIndex = 18;
            // 
            // dtpImportDatum_Bis
            // 
            this.dtpImportDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpImportDatum_Bis.Location = new System.Drawing.Point(760, 56);
            this.dtpImportDatum_Bis.Name = "dtpImportDatum_Bis";
            this.dtpImportDatum_Bis.Size = new System.Drawing.Size(96, 20);
            this.dtpImportDatum_Bis.TabIndex = 19;
            // 
            // dtpVorgangDatum_Bis
            // 
            this.dtpVorgangDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpVorgangDatum_Bis.Location = new System.Drawing.Point(310, 56);
            this.dtpVorgangDatum_Bis.Name = "dtpVorgangDatum_Bis";
            this.dtpVorgangDatum_Bis.Size = new System.Drawing.Size(96, 20);
            this.dtpVorgangDatum_Bis.TabIndex = 20;
            // 
            // dtpBuchungDatumZeit_Von
            // 
            this.dtpBuchungDatumZeit_Von.CustomFormat = "";
            this.dtpBuchungDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpBuchungDatumZeit_Von.Location = new System.Drawing.Point(640, 32);
            this.dtpBuchungDatumZeit_Von.Name = "dtpBuchungDatumZeit_Von";
            this.dtpBuchungDatumZeit_Von.ShowUpDown = true;
            this.dtpBuchungDatumZeit_Von.Size = new System.Drawing.Size(73, 20);
            this.dtpBuchungDatumZeit_Von.TabIndex = 14;
            // 
            // dtpImportDatumZeit_Von
            // 
            this.dtpImportDatumZeit_Von.CustomFormat = "";
            this.dtpImportDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpImportDatumZeit_Von.Location = new System.Drawing.Point(865, 32);
            this.dtpImportDatumZeit_Von.Name = "dtpImportDatumZeit_Von";
            this.dtpImportDatumZeit_Von.ShowUpDown = true;
            this.dtpImportDatumZeit_Von.Size = new System.Drawing.Size(73, 20);
            this.dtpImportDatumZeit_Von.TabIndex = 13;
            // 
            // dtpVorgangDatumZeit_Von
            // 
            this.dtpVorgangDatumZeit_Von.CustomFormat = "";
            this.dtpVorgangDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpVorgangDatumZeit_Von.Location = new System.Drawing.Point(415, 32);
            this.dtpVorgangDatumZeit_Von.Name = "dtpVorgangDatumZeit_Von";
            this.dtpVorgangDatumZeit_Von.ShowUpDown = true;
            this.dtpVorgangDatumZeit_Von.Size = new System.Drawing.Size(73, 20);
            this.dtpVorgangDatumZeit_Von.TabIndex = 12;
            // 
            // dtpBuchungDatum_Von
            // 
            this.dtpBuchungDatum_Von.CustomFormat = "";
            this.dtpBuchungDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpBuchungDatum_Von.Location = new System.Drawing.Point(535, 32);
            this.dtpBuchungDatum_Von.Name = "dtpBuchungDatum_Von";
            this.dtpBuchungDatum_Von.Size = new System.Drawing.Size(96, 20);
            this.dtpBuchungDatum_Von.TabIndex = 17;
            // 
            // dtpImportDatum_Von
            // 
            this.dtpImportDatum_Von.CustomFormat = "";
            this.dtpImportDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpImportDatum_Von.Location = new System.Drawing.Point(760, 32);
            this.dtpImportDatum_Von.Name = "dtpImportDatum_Von";
            this.dtpImportDatum_Von.Size = new System.Drawing.Size(96, 20);
            this.dtpImportDatum_Von.TabIndex = 16;
            // 
            // dtpVorgangDatum_Von
            // 
            this.dtpVorgangDatum_Von.CustomFormat = "";
            this.dtpVorgangDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpVorgangDatum_Von.Location = new System.Drawing.Point(310, 32);
            this.dtpVorgangDatum_Von.Name = "dtpVorgangDatum_Von";
            this.dtpVorgangDatum_Von.RightToLeftLayout = true;
            this.dtpVorgangDatum_Von.Size = new System.Drawing.Size(96, 20);
            this.dtpVorgangDatum_Von.TabIndex = 15;
            // 
            // lblVorgangDatum_Von
            // 
            this.lblVorgangDatum_Von.AutoSize = true;
            this.lblVorgangDatum_Von.Location = new System.Drawing.Point(278, 36);
            this.lblVorgangDatum_Von.Name = "lblVorgangDatum_Von";
            this.lblVorgangDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblVorgangDatum_Von.TabIndex = 30;
            this.lblVorgangDatum_Von.Text = "von|117, 8, 7";
            this.lblVorgangDatum_Von.Visible = false;
            // 
            // lblVorgangDatum_Bis
            // 
            this.lblVorgangDatum_Bis.AutoSize = true;
            this.lblVorgangDatum_Bis.Location = new System.Drawing.Point(278, 60);
            this.lblVorgangDatum_Bis.Name = "lblVorgangDatum_Bis";
            this.lblVorgangDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblVorgangDatum_Bis.TabIndex = 30;
            this.lblVorgangDatum_Bis.Text = "bis|117, 8, 8";
            this.lblVorgangDatum_Bis.Visible = false;
            // 
            // lblImportDatum_Von
            // 
            this.lblImportDatum_Von.AutoSize = true;
            this.lblImportDatum_Von.Location = new System.Drawing.Point(727, 36);
            this.lblImportDatum_Von.Name = "lblImportDatum_Von";
            this.lblImportDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblImportDatum_Von.TabIndex = 30;
            this.lblImportDatum_Von.Text = "von|117, 8, 7";
            this.lblImportDatum_Von.Visible = false;
            // 
            // lblImportDatum_Bis
            // 
            this.lblImportDatum_Bis.AutoSize = true;
            this.lblImportDatum_Bis.Location = new System.Drawing.Point(727, 60);
            this.lblImportDatum_Bis.Name = "lblImportDatum_Bis";
            this.lblImportDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblImportDatum_Bis.TabIndex = 30;
            this.lblImportDatum_Bis.Text = "bis|117, 8, 8";
            this.lblImportDatum_Bis.Visible = false;
            // 
            // lblBuchungDatum_Von
            // 
            this.lblBuchungDatum_Von.AutoSize = true;
            this.lblBuchungDatum_Von.Location = new System.Drawing.Point(502, 36);
            this.lblBuchungDatum_Von.Name = "lblBuchungDatum_Von";
            this.lblBuchungDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblBuchungDatum_Von.TabIndex = 30;
            this.lblBuchungDatum_Von.Text = "von|117, 8, 7";
            this.lblBuchungDatum_Von.Visible = false;
            // 
            // lblBuchungDatum_Bis
            // 
            this.lblBuchungDatum_Bis.AutoSize = true;
            this.lblBuchungDatum_Bis.Location = new System.Drawing.Point(502, 60);
            this.lblBuchungDatum_Bis.Name = "lblBuchungDatum_Bis";
            this.lblBuchungDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblBuchungDatum_Bis.TabIndex = 30;
            this.lblBuchungDatum_Bis.Text = "bis|117, 8, 8";
            this.lblBuchungDatum_Bis.Visible = false;
            // 
            // chkFilialauswahl
            // 
            this.chkFilialauswahl.AutoSize = true;
            this.chkFilialauswahl.Location = new System.Drawing.Point(130, 12);
            this.chkFilialauswahl.Name = "chkFilialauswahl";
            this.chkFilialauswahl.Size = new System.Drawing.Size(132, 17);
            this.chkFilialauswahl.TabIndex = 31;
            this.chkFilialauswahl.Text = "Filialauswahl:|117, 8, 9";
            this.chkFilialauswahl.UseVisualStyleBackColor = true;
            this.chkFilialauswahl.CheckedChanged += new System.EventHandler(this.chkFilialauswahl_CheckedChanged);
            // 
            // btnFilialauswahl
            // 
            this.btnFilialauswahl.Location = new System.Drawing.Point(231, 37);
            this.btnFilialauswahl.Name = "btnFilialauswahl";
            this.btnFilialauswahl.Size = new System.Drawing.Size(35, 23);
            this.btnFilialauswahl.TabIndex = 32;
            this.btnFilialauswahl.Text = "...";
            this.btnFilialauswahl.UseVisualStyleBackColor = true;
            this.btnFilialauswahl.Visible = false;
            this.btnFilialauswahl.Click += new System.EventHandler(this.btnFilialauswahl_Click);
            // 
            // txtFilialauswahl
            // 
            this.txtFilialauswahl.Location = new System.Drawing.Point(146, 39);
            this.txtFilialauswahl.Name = "txtFilialauswahl";
            this.txtFilialauswahl.Size = new System.Drawing.Size(79, 20);
            this.txtFilialauswahl.TabIndex = 33;
            this.txtFilialauswahl.Visible = false;
            // 
            // frmBackOfficeFilter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(951, 127);
            this.Controls.Add(this.txtFilialauswahl);
            this.Controls.Add(this.btnFilialauswahl);
            this.Controls.Add(this.chkFilialauswahl);
            this.Controls.Add(this.dtpImportDatumZeit_Bis);
            this.Controls.Add(this.dtpImportDatum_Bis);
            this.Controls.Add(this.dtpImportDatumZeit_Von);
            this.Controls.Add(this.dtpImportDatum_Von);
            this.Controls.Add(this.dtpBuchungDatumZeit_Bis);
            this.Controls.Add(this.dtpBuchungDatum_Bis);
            this.Controls.Add(this.dtpBuchungDatumZeit_Von);
            this.Controls.Add(this.dtpBuchungDatum_Von);
            this.Controls.Add(this.dtpVorgangDatumZeit_Bis);
            this.Controls.Add(this.dtpVorgangDatum_Bis);
            this.Controls.Add(this.dtpVorgangDatumZeit_Von);
            this.Controls.Add(this.dtpVorgangDatum_Von);
            this.Controls.Add(this.chkImportDatum);
            this.Controls.Add(this.chkBuchungDatum);
            this.Controls.Add(this.chkVorgangDatum);
            this.Controls.Add(this.lblBuchungDatum_Bis);
            this.Controls.Add(this.lblImportDatum_Bis);
            this.Controls.Add(this.lblVorgangDatum_Bis);
            this.Controls.Add(this.lblBuchungDatum_Von);
            this.Controls.Add(this.lblImportDatum_Von);
            this.Controls.Add(this.lblVorgangDatum_Von);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.chkStatusUngebucht);
            this.Controls.Add(this.chkStatusGebucht);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Name = "frmBackOfficeFilter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Filter-Einstellungen|117, 7, 23";
            this.Load += new System.EventHandler(this.frmBackOfficeFilter_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private HISForm.AI_Button btnOK;
        private HISForm.AI_Button btnAbbruch;
        private HISForm.AI_Label aI_Label1;
        private HISForm.AI_CheckBox chkStatusUngebucht;
        private HISForm.AI_CheckBox chkBuchungDatum;
        private HISForm.AI_CheckBox chkImportDatum;
        private HISForm.AI_CheckBox chkVorgangDatum;
        private HISForm.AI_CheckBox chkStatusGebucht;
        private System.Windows.Forms.DateTimePicker dtpBuchungDatumZeit_Bis;
        private System.Windows.Forms.DateTimePicker dtpImportDatumZeit_Bis;
        private System.Windows.Forms.DateTimePicker dtpVorgangDatumZeit_Bis;
        private System.Windows.Forms.DateTimePicker dtpBuchungDatum_Bis;
        private System.Windows.Forms.DateTimePicker dtpImportDatum_Bis;
        private System.Windows.Forms.DateTimePicker dtpVorgangDatum_Bis;
        private System.Windows.Forms.DateTimePicker dtpBuchungDatumZeit_Von;
        private System.Windows.Forms.DateTimePicker dtpImportDatumZeit_Von;
        private System.Windows.Forms.DateTimePicker dtpVorgangDatumZeit_Von;
        private System.Windows.Forms.DateTimePicker dtpBuchungDatum_Von;
        private System.Windows.Forms.DateTimePicker dtpImportDatum_Von;
        private System.Windows.Forms.DateTimePicker dtpVorgangDatum_Von;
        private HISForm.AI_Label lblVorgangDatum_Von;
        private HISForm.AI_Label lblVorgangDatum_Bis;
        private HISForm.AI_Label lblImportDatum_Von;
        private HISForm.AI_Label lblImportDatum_Bis;
        private HISForm.AI_Label lblBuchungDatum_Von;
        private HISForm.AI_Label lblBuchungDatum_Bis;
        private HISForm.AI_CheckBox chkFilialauswahl;
        private System.Windows.Forms.Button btnFilialauswahl;
        private System.Windows.Forms.TextBox txtFilialauswahl;
    }
}
