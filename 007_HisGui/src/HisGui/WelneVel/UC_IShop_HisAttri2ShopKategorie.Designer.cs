namespace HisGui.WelneVel
{
    partial class UC_IShop_HisAttri2ShopKategorie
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("NrHis");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikel");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikelShop");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzArtikelShopAktiv");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzKategorien");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Kategorien");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("KategorienIDs_NEU");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("KategorienIDs_ALT");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("KategorienAuswahl");
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("NrHis");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Name");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikel");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikelShop");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzArtikelShopAktiv", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzKategorien");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Kategorien");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("KategorienIDs_NEU");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("KategorienIDs_ALT");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("KategorienAuswahl");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            this.btnSpeichern = new HISForm.AI_Button();
            this.btnAnzahlArtikel = new HISForm.AI_Button();
            this.udsHisAttri2ShopKategorie = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.ugHisAttri2ShopKategorie = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.btnAuswahIlShop = new HISForm.AI_Button();
            this.lblIShop = new HISForm.AI_Label();
            this.aI_Label1 = new HISForm.AI_Label();
            ((System.ComponentModel.ISupportInitialize)(this.udsHisAttri2ShopKategorie)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugHisAttri2ShopKategorie)).BeginInit();
            this.SuspendLayout();
            // 
            // btnSpeichern
            // 
            this.btnSpeichern.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSpeichern.Enabled = false;
            this.btnSpeichern.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSpeichern.Location = new System.Drawing.Point(562, 568);
            this.btnSpeichern.Name = "btnSpeichern";
            this.btnSpeichern.Size = new System.Drawing.Size(142, 23);
            this.btnSpeichern.TabIndex = 39;
            this.btnSpeichern.Text = "Änderungen speichern";
            this.btnSpeichern.Visible = false;
            this.btnSpeichern.Click += new System.EventHandler(this.btnSpeichern_Click);
            // 
            // btnAnzahlArtikel
            // 
            this.btnAnzahlArtikel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAnzahlArtikel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAnzahlArtikel.Location = new System.Drawing.Point(552, 3);
            this.btnAnzahlArtikel.Name = "btnAnzahlArtikel";
            this.btnAnzahlArtikel.Size = new System.Drawing.Size(152, 23);
            this.btnAnzahlArtikel.TabIndex = 38;
            this.btnAnzahlArtikel.Text = "Anzahl Artikel anzeigen";
            this.btnAnzahlArtikel.Click += new System.EventHandler(this.btnAnzahlArtikel_Click);
            // 
            // udsHisAttri2ShopKategorie
            // 
            ultraDataColumn2.DefaultValue = "";
            ultraDataColumn3.DefaultValue = "";
            ultraDataColumn4.DataType = typeof(int);
            ultraDataColumn4.DefaultValue = 0;
            ultraDataColumn5.DataType = typeof(int);
            ultraDataColumn5.DefaultValue = 0;
            ultraDataColumn6.DataType = typeof(int);
            ultraDataColumn6.DefaultValue = 0;
            ultraDataColumn7.DataType = typeof(int);
            ultraDataColumn7.DefaultValue = 0;
            ultraDataColumn9.DefaultValue = "";
            ultraDataColumn10.DefaultValue = "";
            ultraDataColumn11.DefaultValue = "";
            this.udsHisAttri2ShopKategorie.Band.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4,
            ultraDataColumn5,
            ultraDataColumn6,
            ultraDataColumn7,
            ultraDataColumn8,
            ultraDataColumn9,
            ultraDataColumn10,
            ultraDataColumn11});
            // 
            // ugHisAttri2ShopKategorie
            // 
            this.ugHisAttri2ShopKategorie.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ugHisAttri2ShopKategorie.DataMember = "Band 0";
            this.ugHisAttri2ShopKategorie.DataSource = this.udsHisAttri2ShopKategorie;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.Fixed = true;
            ultraGridColumn1.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            ultraGridColumn2.Header.VisiblePosition = 2;
            ultraGridColumn2.Hidden = true;
            ultraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            ultraGridColumn3.Header.Fixed = true;
            ultraGridColumn3.Header.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button;
            ultraGridColumn3.Header.VisiblePosition = 1;
            ultraGridColumn4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            appearance2.TextHAlignAsString = "Center";
            ultraGridColumn4.CellAppearance = appearance2;
            ultraGridColumn4.Format = "######";
            ultraGridColumn4.Header.VisiblePosition = 3;
            ultraGridColumn4.Hidden = true;
            ultraGridColumn4.MaskInput = "";
            ultraGridColumn5.Format = "######";
            ultraGridColumn5.Header.VisiblePosition = 4;
            ultraGridColumn5.Hidden = true;
            ultraGridColumn6.Format = "######";
            ultraGridColumn6.Header.VisiblePosition = 5;
            ultraGridColumn6.Hidden = true;
            ultraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            appearance3.TextHAlignAsString = "Center";
            ultraGridColumn7.CellAppearance = appearance3;
            ultraGridColumn7.Format = "######";
            ultraGridColumn7.Header.VisiblePosition = 6;
            ultraGridColumn7.MaskInput = "";
            ultraGridColumn8.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit;
            ultraGridColumn8.Header.VisiblePosition = 8;
            ultraGridColumn9.Header.VisiblePosition = 7;
            ultraGridColumn9.Hidden = true;
            ultraGridColumn10.Header.VisiblePosition = 9;
            ultraGridColumn10.Hidden = true;
            ultraGridColumn11.ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always;
            ultraGridColumn11.Header.Caption = "...";
            ultraGridColumn11.Header.VisiblePosition = 10;
            ultraGridColumn11.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11});
            this.ugHisAttri2ShopKategorie.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugHisAttri2ShopKategorie.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisAttri2ShopKategorie.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance4.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance4.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2ShopKategorie.DisplayLayout.GroupByBox.Appearance = appearance4;
            appearance5.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisAttri2ShopKategorie.DisplayLayout.GroupByBox.BandLabelAppearance = appearance5;
            this.ugHisAttri2ShopKategorie.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugHisAttri2ShopKategorie.DisplayLayout.GroupByBox.Hidden = true;
            appearance6.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance6.BackColor2 = System.Drawing.SystemColors.Control;
            appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance6.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugHisAttri2ShopKategorie.DisplayLayout.GroupByBox.PromptAppearance = appearance6;
            this.ugHisAttri2ShopKategorie.DisplayLayout.MaxColScrollRegions = 1;
            this.ugHisAttri2ShopKategorie.DisplayLayout.MaxRowScrollRegions = 1;
            appearance7.BackColor = System.Drawing.SystemColors.Window;
            appearance7.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.ActiveCellAppearance = appearance7;
            appearance8.BackColor = System.Drawing.SystemColors.Highlight;
            appearance8.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.ActiveRowAppearance = appearance8;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance9.BackColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.CardAreaAppearance = appearance9;
            appearance10.BorderColor = System.Drawing.Color.Silver;
            appearance10.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.CellAppearance = appearance10;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.CellPadding = 0;
            appearance11.BackColor = System.Drawing.SystemColors.Control;
            appearance11.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance11.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance11.BorderColor = System.Drawing.SystemColors.Window;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.GroupByRowAppearance = appearance11;
            appearance12.TextHAlignAsString = "Left";
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.HeaderAppearance = appearance12;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance13.BackColor = System.Drawing.SystemColors.Window;
            appearance13.BorderColor = System.Drawing.Color.Silver;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.RowAppearance = appearance13;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False;
            appearance14.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugHisAttri2ShopKategorie.DisplayLayout.Override.TemplateAddRowAppearance = appearance14;
            this.ugHisAttri2ShopKategorie.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugHisAttri2ShopKategorie.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugHisAttri2ShopKategorie.DisplayLayout.UseFixedHeaders = true;
            this.ugHisAttri2ShopKategorie.Location = new System.Drawing.Point(8, 32);
            this.ugHisAttri2ShopKategorie.Name = "ugHisAttri2ShopKategorie";
            this.ugHisAttri2ShopKategorie.Size = new System.Drawing.Size(696, 527);
            this.ugHisAttri2ShopKategorie.TabIndex = 34;
            this.ugHisAttri2ShopKategorie.Text = "ultraGrid1";
            this.ugHisAttri2ShopKategorie.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugHisAttri2ShopKategorie_InitializeLayout);
            this.ugHisAttri2ShopKategorie.ClickCellButton += new Infragistics.Win.UltraWinGrid.CellEventHandler(this.ugHisAttri2ShopKategorie_ClickCellButton);
            this.ugHisAttri2ShopKategorie.DoubleClickCell += new Infragistics.Win.UltraWinGrid.DoubleClickCellEventHandler(this.ugHisAttri2ShopKategorie_DoubleClickCell);
            // 
            // btnAuswahIlShop
            // 
            this.btnAuswahIlShop.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAuswahIlShop.Location = new System.Drawing.Point(170, 3);
            this.btnAuswahIlShop.Name = "btnAuswahIlShop";
            this.btnAuswahIlShop.Size = new System.Drawing.Size(116, 23);
            this.btnAuswahIlShop.TabIndex = 42;
            this.btnAuswahIlShop.Text = "Shop wechseln";
            this.btnAuswahIlShop.Visible = false;
            this.btnAuswahIlShop.Click += new System.EventHandler(this.btnAuswahlIShop_Click);
            // 
            // lblIShop
            // 
            this.lblIShop.AutoSize = true;
            this.lblIShop.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIShop.Location = new System.Drawing.Point(48, 8);
            this.lblIShop.Name = "lblIShop";
            this.lblIShop.Size = new System.Drawing.Size(48, 16);
            this.lblIShop.TabIndex = 41;
            this.lblIShop.Text = "(Shop)";
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.aI_Label1.Location = new System.Drawing.Point(8, 8);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(40, 16);
            this.aI_Label1.TabIndex = 40;
            this.aI_Label1.Text = "Shop";
            // 
            // UC_IShop_HisAttri2ShopKategorie
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.btnAuswahIlShop);
            this.Controls.Add(this.lblIShop);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.btnSpeichern);
            this.Controls.Add(this.btnAnzahlArtikel);
            this.Controls.Add(this.ugHisAttri2ShopKategorie);
            this.Name = "UC_IShop_HisAttri2ShopKategorie";
            this.Size = new System.Drawing.Size(720, 600);
            this.Load += new System.EventHandler(this.UC_IShop_HisAttri2ShopKategorie_Load);
            ((System.ComponentModel.ISupportInitialize)(this.udsHisAttri2ShopKategorie)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ugHisAttri2ShopKategorie)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private HISForm.AI_Button btnSpeichern;
        private HISForm.AI_Button btnAnzahlArtikel;
        private Infragistics.Win.UltraWinDataSource.UltraDataSource udsHisAttri2ShopKategorie;
        private Infragistics.Win.UltraWinGrid.UltraGrid ugHisAttri2ShopKategorie;
        private HISForm.AI_Button btnAuswahIlShop;
        private HISForm.AI_Label lblIShop;
        private HISForm.AI_Label aI_Label1;
    }
}
