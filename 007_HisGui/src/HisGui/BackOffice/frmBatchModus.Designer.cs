namespace HisGui.BackOffice
{
    partial class frmBatchModus
    {
        private System.ComponentModel.IContainer components;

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
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Vorgang");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("StartDatumZeit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("EndeDatumZeit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Status");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Vorgang");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("StartDatumZeit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("EndeDatumZeit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Status");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            this.grpVorgangAktuell = new System.Windows.Forms.GroupBox();
            this.lblWorkerStatus = new System.Windows.Forms.Label();
            this.btnCancelVorgang = new HISForm.AI_Button();
            this.lblEndeDatumZeit = new System.Windows.Forms.Label();
            this.lblStartDatumZeit = new System.Windows.Forms.Label();
            this.lblVorgang = new System.Windows.Forms.Label();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.lblVorgangStatus = new System.Windows.Forms.Label();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.udsVorgangsliste = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.ugVorgangslliste = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.btnCancelRest = new HISForm.AI_Button();
            this.btnCancelAlles = new HISForm.AI_Button();
            this.btnOK = new HISForm.AI_Button();
            this.grpVorgangAktuell.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udsVorgangsliste)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugVorgangslliste)).BeginInit();
            this.SuspendLayout();
            // 
            // grpVorgangAktuell
            // 
            this.grpVorgangAktuell.Controls.Add(this.lblWorkerStatus);
            this.grpVorgangAktuell.Controls.Add(this.btnCancelVorgang);
            this.grpVorgangAktuell.Controls.Add(this.lblEndeDatumZeit);
            this.grpVorgangAktuell.Controls.Add(this.lblStartDatumZeit);
            this.grpVorgangAktuell.Controls.Add(this.lblVorgang);
            this.grpVorgangAktuell.Controls.Add(this.progressBar1);
            this.grpVorgangAktuell.Controls.Add(this.lblVorgangStatus);
            this.grpVorgangAktuell.Location = new System.Drawing.Point(12, 12);
            this.grpVorgangAktuell.Name = "grpVorgangAktuell";
            this.grpVorgangAktuell.Size = new System.Drawing.Size(760, 125);
            this.grpVorgangAktuell.TabIndex = 1;
            this.grpVorgangAktuell.TabStop = false;
            this.grpVorgangAktuell.Text = "Aktueller Vorgang|117, 10, 1";
            // 
            // lblWorkerStatus
            // 
            this.lblWorkerStatus.AutoSize = true;
            this.lblWorkerStatus.Location = new System.Drawing.Point(12, 101);
            this.lblWorkerStatus.Name = "lblWorkerStatus";
            this.lblWorkerStatus.Size = new System.Drawing.Size(81, 13);
            this.lblWorkerStatus.TabIndex = 15;
            this.lblWorkerStatus.Text = "(Worker-Status)";
            // 
            // btnCancelVorgang
            // 
            this.btnCancelVorgang.Location = new System.Drawing.Point(586, 96);
            this.btnCancelVorgang.Name = "btnCancelVorgang";
            this.btnCancelVorgang.Size = new System.Drawing.Size(168, 23);
            this.btnCancelVorgang.TabIndex = 14;
            this.btnCancelVorgang.Text = "Aktuellen Vorgang abbrechen|117, 10, 8";
            this.btnCancelVorgang.Visible = false;
            this.btnCancelVorgang.Click += new System.EventHandler(this.btnCancelVorgang_Click);
            // 
            // lblEndeDatumZeit
            // 
            this.lblEndeDatumZeit.Location = new System.Drawing.Point(583, 42);
            this.lblEndeDatumZeit.Name = "lblEndeDatumZeit";
            this.lblEndeDatumZeit.Size = new System.Drawing.Size(171, 13);
            this.lblEndeDatumZeit.TabIndex = 13;
            this.lblEndeDatumZeit.Text = "(EndeDatumZeit)";
            this.lblEndeDatumZeit.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblStartDatumZeit
            // 
            this.lblStartDatumZeit.Location = new System.Drawing.Point(583, 20);
            this.lblStartDatumZeit.Name = "lblStartDatumZeit";
            this.lblStartDatumZeit.Size = new System.Drawing.Size(171, 13);
            this.lblStartDatumZeit.TabIndex = 11;
            this.lblStartDatumZeit.Text = "(StartDatumZeit)";
            this.lblStartDatumZeit.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblVorgang
            // 
            this.lblVorgang.AutoSize = true;
            this.lblVorgang.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVorgang.Location = new System.Drawing.Point(12, 20);
            this.lblVorgang.Name = "lblVorgang";
            this.lblVorgang.Size = new System.Drawing.Size(62, 13);
            this.lblVorgang.TabIndex = 10;
            this.lblVorgang.Text = "(Vorgang)";
            // 
            // progressBar1
            // 
            this.progressBar1.Location = new System.Drawing.Point(15, 67);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(739, 23);
            this.progressBar1.TabIndex = 7;
            // 
            // lblVorgangStatus
            // 
            this.lblVorgangStatus.AutoSize = true;
            this.lblVorgangStatus.Location = new System.Drawing.Point(12, 42);
            this.lblVorgangStatus.Name = "lblVorgangStatus";
            this.lblVorgangStatus.Size = new System.Drawing.Size(86, 13);
            this.lblVorgangStatus.TabIndex = 6;
            this.lblVorgangStatus.Text = "(Vorgang-Status)";
            // 
            // backgroundWorker1
            // 
            this.backgroundWorker1.WorkerReportsProgress = true;
            this.backgroundWorker1.WorkerSupportsCancellation = true;
            this.backgroundWorker1.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundWorker1_DoWork);
            this.backgroundWorker1.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(this.backgroundWorker1_ProgressChanged);
            this.backgroundWorker1.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.backgroundWorker1_RunWorkerCompleted);
            // 
            // udsVorgangsliste
            // 
            ultraDataColumn1.DefaultValue = "";
            ultraDataColumn2.DataType = typeof(System.DateTime);
            ultraDataColumn3.DataType = typeof(System.DateTime);
            ultraDataColumn4.DefaultValue = "";
            this.udsVorgangsliste.Band.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4});
            // 
            // ugVorgangslliste
            // 
            this.ugVorgangslliste.DataMember = "Band 0";
            this.ugVorgangslliste.DataSource = this.udsVorgangsliste;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugVorgangslliste.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn1.Width = 196;
            ultraGridColumn2.Format = "dd.MM.yyyy   HH:mm:ss";
            ultraGridColumn2.Header.VisiblePosition = 1;
            ultraGridColumn2.Width = 117;
            ultraGridColumn3.Format = "dd.MM.yyyy   HH:mm:ss";
            ultraGridColumn3.Header.VisiblePosition = 2;
            ultraGridColumn3.Width = 123;
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn4.Width = 285;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4});
            this.ugVorgangslliste.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugVorgangslliste.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugVorgangslliste.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance2.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance2.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance2.BorderColor = System.Drawing.SystemColors.Window;
            this.ugVorgangslliste.DisplayLayout.GroupByBox.Appearance = appearance2;
            appearance3.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugVorgangslliste.DisplayLayout.GroupByBox.BandLabelAppearance = appearance3;
            this.ugVorgangslliste.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance4.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance4.BackColor2 = System.Drawing.SystemColors.Control;
            appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance4.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugVorgangslliste.DisplayLayout.GroupByBox.PromptAppearance = appearance4;
            this.ugVorgangslliste.DisplayLayout.MaxColScrollRegions = 1;
            this.ugVorgangslliste.DisplayLayout.MaxRowScrollRegions = 1;
            appearance5.BackColor = System.Drawing.SystemColors.Window;
            appearance5.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugVorgangslliste.DisplayLayout.Override.ActiveCellAppearance = appearance5;
            appearance6.BackColor = System.Drawing.SystemColors.Highlight;
            appearance6.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugVorgangslliste.DisplayLayout.Override.ActiveRowAppearance = appearance6;
            this.ugVorgangslliste.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No;
            this.ugVorgangslliste.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugVorgangslliste.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False;
            this.ugVorgangslliste.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugVorgangslliste.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugVorgangslliste.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance7.BackColor = System.Drawing.SystemColors.Window;
            this.ugVorgangslliste.DisplayLayout.Override.CardAreaAppearance = appearance7;
            appearance8.BorderColor = System.Drawing.Color.Silver;
            appearance8.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugVorgangslliste.DisplayLayout.Override.CellAppearance = appearance8;
            this.ugVorgangslliste.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugVorgangslliste.DisplayLayout.Override.CellPadding = 0;
            this.ugVorgangslliste.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance9.BackColor = System.Drawing.SystemColors.Control;
            appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance9.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance9.BorderColor = System.Drawing.SystemColors.Window;
            this.ugVorgangslliste.DisplayLayout.Override.GroupByRowAppearance = appearance9;
            appearance10.TextHAlignAsString = "Left";
            this.ugVorgangslliste.DisplayLayout.Override.HeaderAppearance = appearance10;
            this.ugVorgangslliste.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugVorgangslliste.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance11.BackColor = System.Drawing.SystemColors.Window;
            appearance11.BorderColor = System.Drawing.Color.Silver;
            this.ugVorgangslliste.DisplayLayout.Override.RowAppearance = appearance11;
            this.ugVorgangslliste.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugVorgangslliste.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugVorgangslliste.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single;
            appearance12.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugVorgangslliste.DisplayLayout.Override.TemplateAddRowAppearance = appearance12;
            this.ugVorgangslliste.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugVorgangslliste.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugVorgangslliste.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugVorgangslliste.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugVorgangslliste.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ugVorgangslliste.Location = new System.Drawing.Point(12, 172);
            this.ugVorgangslliste.Name = "ugVorgangslliste";
            this.ugVorgangslliste.Size = new System.Drawing.Size(760, 379);
            this.ugVorgangslliste.TabIndex = 3;
            this.ugVorgangslliste.Text = "ultraGrid1";
            // 
            // timer1
            // 
            this.timer1.Interval = 1000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // btnCancelRest
            // 
            this.btnCancelRest.Location = new System.Drawing.Point(12, 143);
            this.btnCancelRest.Name = "btnCancelRest";
            this.btnCancelRest.Size = new System.Drawing.Size(200, 23);
            this.btnCancelRest.TabIndex = 13;
            this.btnCancelRest.Text = "Nachfolgende Vorgänge abbrechen|117, 10, 9";
            this.btnCancelRest.Visible = false;
            this.btnCancelRest.Click += new System.EventHandler(this.btnCancelRest_Click);
            // 
            // btnCancelAlles
            // 
            this.btnCancelAlles.Location = new System.Drawing.Point(218, 144);
            this.btnCancelAlles.Name = "btnCancelAlles";
            this.btnCancelAlles.Size = new System.Drawing.Size(120, 23);
            this.btnCancelAlles.TabIndex = 14;
            this.btnCancelAlles.Text = "Alles abbrechen|117, 10, 10";
            this.btnCancelAlles.Visible = false;
            this.btnCancelAlles.Click += new System.EventHandler(this.btnCancelAlles_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(697, 143);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 15;
            this.btnOK.Text = "OK|32,1,10035";
            this.btnOK.Visible = false;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // frmBatchModus
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(784, 562);
            this.ControlBox = false;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancelAlles);
            this.Controls.Add(this.btnCancelRest);
            this.Controls.Add(this.ugVorgangslliste);
            this.Controls.Add(this.grpVorgangAktuell);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmBatchModus";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "";
            this.Load += new System.EventHandler(this.frmBatchModus_Load);
            this.grpVorgangAktuell.ResumeLayout(false);
            this.grpVorgangAktuell.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udsVorgangsliste)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugVorgangslliste)).EndInit();
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.GroupBox grpVorgangAktuell;
        private System.Windows.Forms.ProgressBar progressBar1;
        private System.Windows.Forms.Label lblVorgangStatus;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsVorgangsliste;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugVorgangslliste;
        private System.Windows.Forms.Label lblVorgang;
        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.Label lblEndeDatumZeit;
        private System.Windows.Forms.Label lblStartDatumZeit;
        private HISForm.AI_Button btnCancelVorgang;
        private HISForm.AI_Button btnCancelRest;
        private HISForm.AI_Button btnCancelAlles;
        private HISForm.AI_Button btnOK;
        private System.Windows.Forms.Label lblWorkerStatus;
    }
}
