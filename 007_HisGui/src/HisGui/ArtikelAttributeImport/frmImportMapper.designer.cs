namespace HisGui.ArtikelAttributeImport
{
    partial class frmImportMapper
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

        #region Vom Komponenten-Designer generierter Code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_0 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SpalteNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SpalteName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SpalteInfotext");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("SpalteBeispieltext");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HISAttribut");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("HISAttributAuswahl");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Ersetzen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Loeschen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn _udsDesignTime_Column_8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Fehler");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand _ugDesignTime_Band_0 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_0 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SpalteNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SpalteName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SpalteInfotext");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("SpalteBeispieltext");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HISAttribut");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("HISAttributAuswahl");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Ersetzen");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Loeschen");
            Infragistics.Win.UltraWinGrid.UltraGridColumn _ugDesignTime_Column_8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Fehler");
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            this.cbArtikelID = new System.Windows.Forms.ComboBox();
            this.lblArtikelID = new HISForm.AI_Label();
            this.udsImportMapper = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.ugImportMapper = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.lblLabelZeile = new HISForm.AI_Label();
            this.lblZeile = new HISForm.AI_Label();
            this.btnZeileErste = new System.Windows.Forms.Button();
            this.btnZeileVorherige = new System.Windows.Forms.Button();
            this.btnZeileNaechste = new System.Windows.Forms.Button();
            this.btnZeileLetzte = new System.Windows.Forms.Button();
            this.btnOK = new HISForm.AI_Button();
            this.btnAbbruch = new HISForm.AI_Button();
            this.lblFehler = new HISForm.AI_Label();
            this.btnDatenPruefen = new HISForm.AI_Button();
            this.aI_Label2 = new HISForm.AI_Label();
            this.cbZeichensatz = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.udsImportMapper)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugImportMapper)).BeginInit();
            this.SuspendLayout();
            // 
            // cbArtikelID
            // 
            this.cbArtikelID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbArtikelID.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbArtikelID.FormattingEnabled = true;
            this.cbArtikelID.Location = new System.Drawing.Point(80, 20);
            this.cbArtikelID.Name = "cbArtikelID";
            this.cbArtikelID.Size = new System.Drawing.Size(174, 24);
            this.cbArtikelID.TabIndex = 0;
            // 
            // lblArtikelID
            // 
            this.lblArtikelID.AutoSize = true;
            this.lblArtikelID.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblArtikelID.Location = new System.Drawing.Point(12, 23);
            this.lblArtikelID.Name = "lblArtikelID";
            this.lblArtikelID.Size = new System.Drawing.Size(62, 16);
            this.lblArtikelID.TabIndex = 30;
            this.lblArtikelID.Text = "Artikel-ID";
            // 
            // udsImportMapper
            // 
            _udsDesignTime_Column_0.DataType = typeof(int);
            _udsDesignTime_Column_0.DefaultValue = 0;
            _udsDesignTime_Column_0.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            _udsDesignTime_Column_1.DefaultValue = "";
            _udsDesignTime_Column_1.ReadOnly = Infragistics.Win.DefaultableBoolean.True;
            _udsDesignTime_Column_2.DefaultValue = "";
            _udsDesignTime_Column_3.DefaultValue = "";
            _udsDesignTime_Column_4.DefaultValue = "";
            _udsDesignTime_Column_5.DefaultValue = "";
            _udsDesignTime_Column_6.DataType = typeof(bool);
            _udsDesignTime_Column_6.DefaultValue = false;
            _udsDesignTime_Column_7.DataType = typeof(bool);
            _udsDesignTime_Column_7.DefaultValue = false;
            _udsDesignTime_Column_8.DefaultValue = "";
            this.udsImportMapper.Band.Columns.AddRange(new object[] {
            _udsDesignTime_Column_0,
            _udsDesignTime_Column_1,
            _udsDesignTime_Column_2,
            _udsDesignTime_Column_3,
            _udsDesignTime_Column_4,
            _udsDesignTime_Column_5,
            _udsDesignTime_Column_6,
            _udsDesignTime_Column_7,
            _udsDesignTime_Column_8});
            // 
            // ugImportMapper
            // 
            this.ugImportMapper.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ugImportMapper.DataMember = "Band 0";
            this.ugImportMapper.DataSource = this.udsImportMapper;
            appearance1.FontData.SizeInPoints = 10F;
            this.ugImportMapper.DisplayLayout.Appearance = appearance1;
            _ugDesignTime_Column_0.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
            _ugDesignTime_Column_0.Header.VisiblePosition = 0;
            _ugDesignTime_Column_0.Width = 50;
            _ugDesignTime_Column_1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
            _ugDesignTime_Column_1.Header.VisiblePosition = 1;
            _ugDesignTime_Column_1.Width = 100;
            _ugDesignTime_Column_2.Header.VisiblePosition = 2;
            _ugDesignTime_Column_2.Hidden = true;
            _ugDesignTime_Column_3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
            _ugDesignTime_Column_3.Header.VisiblePosition = 3;
            _ugDesignTime_Column_3.Width = 125;
            _ugDesignTime_Column_4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
            _ugDesignTime_Column_4.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button;
            _ugDesignTime_Column_4.Header.VisiblePosition = 4;
            _ugDesignTime_Column_4.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
            _ugDesignTime_Column_4.Width = 200;
            _ugDesignTime_Column_5.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled;
            appearance2.TextHAlignAsString = "Center";
            _ugDesignTime_Column_5.CellAppearance = appearance2;
            _ugDesignTime_Column_5.Header.VisiblePosition = 5;
            _ugDesignTime_Column_5.Width = 50;
            _ugDesignTime_Column_6.Header.VisiblePosition = 6;
            _ugDesignTime_Column_6.Width = 50;
            _ugDesignTime_Column_7.Header.VisiblePosition = 7;
            _ugDesignTime_Column_7.Width = 50;
            appearance9.ForeColor = System.Drawing.Color.Red;
            _ugDesignTime_Column_8.CellAppearance = appearance9;
            _ugDesignTime_Column_8.Header.VisiblePosition = 8;
            _ugDesignTime_Column_8.Hidden = true;
            _ugDesignTime_Column_8.Width = 300;
            _ugDesignTime_Band_0.Columns.AddRange(new object[] {
            _ugDesignTime_Column_0,
            _ugDesignTime_Column_1,
            _ugDesignTime_Column_2,
            _ugDesignTime_Column_3,
            _ugDesignTime_Column_4,
            _ugDesignTime_Column_5,
            _ugDesignTime_Column_6,
            _ugDesignTime_Column_7,
            _ugDesignTime_Column_8});
            this.ugImportMapper.DisplayLayout.BandsSerializer.Add(_ugDesignTime_Band_0);
            this.ugImportMapper.DisplayLayout.GroupByBox.Hidden = true;
            this.ugImportMapper.DisplayLayout.MaxColScrollRegions = 1;
            this.ugImportMapper.DisplayLayout.MaxRowScrollRegions = 1;
            this.ugImportMapper.DisplayLayout.Scrollbars = Infragistics.Win.UltraWinGrid.Scrollbars.Vertical;
            this.ugImportMapper.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ugImportMapper.Location = new System.Drawing.Point(12, 57);
            this.ugImportMapper.Name = "ugImportMapper";
            this.ugImportMapper.Size = new System.Drawing.Size(984, 575);
            this.ugImportMapper.TabIndex = 31;
            this.ugImportMapper.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugImportMapper_InitializeLayout);
            this.ugImportMapper.ClickCellButton += new Infragistics.Win.UltraWinGrid.CellEventHandler(this.ugImportMapper_ClickCellButton);
            this.ugImportMapper.CellChange += new Infragistics.Win.UltraWinGrid.CellEventHandler(this.ugImportMapper_CellChange);

            // 
            // lblLabelZeile
            // 
            this.lblLabelZeile.AutoSize = true;
            this.lblLabelZeile.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLabelZeile.Location = new System.Drawing.Point(692, 23);
            this.lblLabelZeile.Name = "lblLabelZeile";
            this.lblLabelZeile.Size = new System.Drawing.Size(110, 16);
            this.lblLabelZeile.TabIndex = 37;
            this.lblLabelZeile.Text = "Beispieltext Zeile";
            // 
            // lblZeile
            // 
            this.lblZeile.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblZeile.Location = new System.Drawing.Point(808, 23);
            this.lblZeile.Name = "lblZeile";
            this.lblZeile.Size = new System.Drawing.Size(48, 16);
            this.lblZeile.TabIndex = 38;
            this.lblZeile.Text = "12345";
            this.lblZeile.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // btnZeileErste
            // 
            this.btnZeileErste.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZeileErste.Location = new System.Drawing.Point(862, 20);
            this.btnZeileErste.Name = "btnZeileErste";
            this.btnZeileErste.Size = new System.Drawing.Size(32, 23);
            this.btnZeileErste.TabIndex = 39;
            this.btnZeileErste.Text = "|<";
            this.btnZeileErste.UseVisualStyleBackColor = true;
            this.btnZeileErste.Click += new System.EventHandler(this.btnZeileErste_Click);
            // 
            // btnZeileVorherige
            // 
            this.btnZeileVorherige.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZeileVorherige.Location = new System.Drawing.Point(896, 20);
            this.btnZeileVorherige.Name = "btnZeileVorherige";
            this.btnZeileVorherige.Size = new System.Drawing.Size(32, 23);
            this.btnZeileVorherige.TabIndex = 40;
            this.btnZeileVorherige.Text = "<";
            this.btnZeileVorherige.UseVisualStyleBackColor = true;
            this.btnZeileVorherige.Click += new System.EventHandler(this.btnZeileVorherige_Click);
            // 
            // btnZeileNaechste
            // 
            this.btnZeileNaechste.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZeileNaechste.Location = new System.Drawing.Point(930, 20);
            this.btnZeileNaechste.Name = "btnZeileNaechste";
            this.btnZeileNaechste.Size = new System.Drawing.Size(32, 23);
            this.btnZeileNaechste.TabIndex = 41;
            this.btnZeileNaechste.Text = ">";
            this.btnZeileNaechste.UseVisualStyleBackColor = true;
            this.btnZeileNaechste.Click += new System.EventHandler(this.btnZeileNaechste_Click);
            // 
            // btnZeileLetzte
            // 
            this.btnZeileLetzte.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnZeileLetzte.Location = new System.Drawing.Point(964, 20);
            this.btnZeileLetzte.Name = "btnZeileLetzte";
            this.btnZeileLetzte.Size = new System.Drawing.Size(32, 23);
            this.btnZeileLetzte.TabIndex = 42;
            this.btnZeileLetzte.Text = ">|";
            this.btnZeileLetzte.UseVisualStyleBackColor = true;
            this.btnZeileLetzte.Click += new System.EventHandler(this.btnZeileLetzte_Click);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(921, 654);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 44;
            this.btnOK.Text = "OK|32,1,100035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Location = new System.Drawing.Point(12, 654);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
            this.btnAbbruch.TabIndex = 43;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // lblFehler
            // 
            this.lblFehler.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblFehler.ForeColor = System.Drawing.Color.Red;
            this.lblFehler.Location = new System.Drawing.Point(140, 652);
            this.lblFehler.Name = "lblFehler";
            this.lblFehler.Size = new System.Drawing.Size(415, 16);
            this.lblFehler.TabIndex = 45;
            // 
            // btnDatenPruefen
            // 
            this.btnDatenPruefen.Location = new System.Drawing.Point(727, 654);
            this.btnDatenPruefen.Name = "btnDatenPruefen";
            this.btnDatenPruefen.Size = new System.Drawing.Size(75, 23);
            this.btnDatenPruefen.TabIndex = 46;
            this.btnDatenPruefen.Visible = false;
            // 
            // aI_Label2
            // 
            this.aI_Label2.AutoSize = true;
            this.aI_Label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label2.Location = new System.Drawing.Point(277, 23);
            this.aI_Label2.Name = "aI_Label2";
            this.aI_Label2.Size = new System.Drawing.Size(80, 16);
            this.aI_Label2.TabIndex = 48;
            this.aI_Label2.Text = "Zeichensatz";
            // 
            // cbZeichensatz
            // 
            this.cbZeichensatz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbZeichensatz.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbZeichensatz.FormattingEnabled = true;
            this.cbZeichensatz.Location = new System.Drawing.Point(370, 20);
            this.cbZeichensatz.Name = "cbZeichensatz";
            this.cbZeichensatz.Size = new System.Drawing.Size(174, 24);
            this.cbZeichensatz.TabIndex = 47;
            this.cbZeichensatz.SelectedIndexChanged += new System.EventHandler(this.cbZeichensatz_SelectedIndexChanged);
            // 
            // frmImportMapper
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1008, 689);
            this.Controls.Add(this.aI_Label2);
            this.Controls.Add(this.cbZeichensatz);
            this.Controls.Add(this.btnDatenPruefen);
            this.Controls.Add(this.lblFehler);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnAbbruch);
            this.Controls.Add(this.btnZeileLetzte);
            this.Controls.Add(this.btnZeileNaechste);
            this.Controls.Add(this.btnZeileVorherige);
            this.Controls.Add(this.btnZeileErste);
            this.Controls.Add(this.lblZeile);
            this.Controls.Add(this.lblLabelZeile);
            this.Controls.Add(this.ugImportMapper);
            this.Controls.Add(this.lblArtikelID);
            this.Controls.Add(this.cbArtikelID);
            this.MaximumSize = new System.Drawing.Size(1024, 728);
            this.Name = "frmImportMapper";
            this.Text = "Import-Mapper";
            this.Load += new System.EventHandler(this.frmImportMapper_Load);
            ((System.ComponentModel.ISupportInitialize)(this.udsImportMapper)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugImportMapper)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private HISForm.AI_Button btnAbbruch;
        private HISForm.AI_Button btnOK;
        private HISForm.AI_Label lblArtikelID;
        private System.Windows.Forms.ComboBox cbArtikelID;
        private HISForm.AI_Label lblLabelZeile;
        private HISForm.AI_Label lblZeile;
        private System.Windows.Forms.Button btnZeileErste;
        private System.Windows.Forms.Button btnZeileVorherige;
        private System.Windows.Forms.Button btnZeileNaechste;
        private System.Windows.Forms.Button btnZeileLetzte;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsImportMapper;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugImportMapper;
        private HISForm.AI_Label lblFehler;
        private HISForm.AI_Button btnDatenPruefen;
        private HISForm.AI_Label aI_Label2;
        private System.Windows.Forms.ComboBox cbZeichensatz;
    }
}
